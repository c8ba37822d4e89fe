' Polls one networked printer with a single SNMP Get request and turns the reply into counter
' report lines, per-supply level lines and stored records. QueryDeviceSupplies2 builds the request
' from strings held in ResourceStrings and reads values from the reply by numeric position. It
' then derives several counters and works through twelve supply entries, each in its own Try so
' that a failure skips only that supply. It shares state with the rest of GetData: it clears and
' refills _reportLines and _detailLines, sets DeviceHomolog, Alertas and Eventos, and appends to
' _errorLog. It relies on _deviceName, _deviceSerial, _dh, _logger and _deviceEvents being ready
' before it runs. The steps run in a fixed order: request, counters, report lines, supplies,
' alerts and events, then XML and inventory output.
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Address must be text that SnmpSharpNet's IpAddress can parse, CommunityRead is sent as the
    ''' read community, and Versao picks the SNMP version. The results are not returned; they go
    ''' into the shared lists, into SaveSupplyLevel, WriteXMLData and SaveInventoryReport, and into
    ''' the Alertas and Eventos members.
    ''' </summary>
    Private Sub QueryDeviceSupplies2(ByVal Address As String, ByVal CommunityRead As String, ByVal Versao As String, ByVal ImprimeSaida As Boolean)

        ' This outer handler catches only SnmpException, which is how SnmpSharpNet reports a
        ' failed or timed-out request. Other exceptions raised outside the inner Try blocks leave
        ' the method and reach the caller. Examples are a counter that CInt cannot convert, or a
        ' reply field with no ";" for AuxiliaryScanner.
        Try
            ' Every TraceLog progress call here uses the same first argument and a different
            ' second one. Each marks one stage: start, request done, media fields read, counters
            ' derived, report lines built. A log therefore shows how far a poll got before it
            ' stopped.
            _logger.TraceLog(ResourceStrings.GetString(82361478), ResourceStrings.GetString(82379739))
            '--->Iniciando as variáveis da classe(DeviceHomolog)
            DeviceHomolog = ResourceStrings.GetString(82437252)

            Dim InfoSysName, InfoSerialNumber As String
            Dim Result As Pdu
            Dim Resposta As Object
            Dim SupplyDescription, SupplyColor, SupplyPartNumber, SupplyType As String
            Dim SupplyPercent As Integer
            Dim SupplyFields() As String
            Dim ProcessDate, SupplyDetail, DeviceSerialNumber, DeviceDescription As String
            Dim TotalCounter As Integer
            Dim CurrentDate As String
            Dim ColorCounter As Integer
            Dim SupplySource, DeviceStatus As String
            Dim Param As AgentParameters
            Dim BlackCopies, ColorCopies As Integer
            Dim PropValue, SourceName As String
            Dim BlackCounter, ExtraCounter, TotalOnTime As Integer
            ' The read community is wrapped in an OctetString, and the AgentParameters built from
            ' it carry both the community and the SNMP version into Target2.Request.
            Dim Community As New OctetString(CommunityRead)
            Param = New AgentParameters(Community)
            ' LeadingZero and IPVersion are only passed on to SaveInventoryReport at the end.
            Dim LeadingZero As String = ResourceStrings.GetString(82443000)
            Dim IPVersion As String = ResourceStrings.GetString(82437233)
            ' CurrentDate keeps the time of day and goes into the report lines, WriteXMLData and
            ' SaveInventoryReport. ProcessDate keeps only the day and goes into the detail lines
            ' and SaveSupplyLevel. Both are taken once, so every line from this poll shares the
            ' same stamp.
            CurrentDate = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
            ProcessDate = Format(Date.Now, "yyyy-MM-dd")
            ' Both lists are class-level and are emptied on every call. After the method ends they
            ' hold only this device's lines, or the lines added before an exception stopped it.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Versao is trimmed and upper-cased before matching, so " v2c " selects Ver2. A value
            ' matching none of the three cases leaves Param.Version at whatever AgentParameters
            ' starts with.
            PropValue = Versao.ToUpper().Trim()
            Select Case PropValue
                Case "V1"
                    Param.Version = SnmpVersion.Ver1
                    Resposta = New SnmpV1Packet
                Case "V2C"
                    Param.Version = SnmpVersion.Ver2
                    Resposta = New SnmpV2Packet
                Case "V3"
                    Param.Version = SnmpVersion.Ver3
                    Resposta = New SnmpV3Packet
            End Select

            ' The reply is requested on UDP port 161 with a 2000 millisecond timeout and 1 retry,
            ' so an unreachable device makes Request wait about two timeouts before throwing
            ' SnmpException.
            Dim target As IpAddress = New IpAddress(Address)
            Dim Target2 As New UdpTarget(CType(target, System.Net.IPAddress), 161, 2000, 1)
            ' An SNMP Get reply carries its variable bindings in request order, and the reads
            ' below pick values by numeric index. The order of these Add calls therefore gives
            ' each index its meaning. The first Add is position 0, so black toner's description at
            ' index 19 is the twentieth entry. The same resource string is added at positions 15
            ' through 18 and again at 55, and WorkTime reads position 55. Inserting, removing or
            ' moving any entry shifts every read after it, so the indexes in the reads must be
            ' changed together with this list.
            Result = New Pdu(PduType.Get)
            Result.VbList.Add(ResourceStrings.GetString(82365051))
            Result.VbList.Add(ResourceStrings.GetString(82392063))
            Result.VbList.Add(ResourceStrings.GetString(82392030))
            Result.VbList.Add(ResourceStrings.GetString(82391976))
            Result.VbList.Add(ResourceStrings.GetString(82439209))
            Result.VbList.Add(ResourceStrings.GetString(82397990))
            Result.VbList.Add(ResourceStrings.GetString(82398015))
            Result.VbList.Add(ResourceStrings.GetString(82436139))
            Result.VbList.Add(ResourceStrings.GetString(82401073))
            Result.VbList.Add(ResourceStrings.GetString(82365557))
            Result.VbList.Add(ResourceStrings.GetString(82365784))
            Result.VbList.Add(ResourceStrings.GetString(82365748))
            Result.VbList.Add(ResourceStrings.GetString(82366053))
            Result.VbList.Add(ResourceStrings.GetString(82366001))
            Result.VbList.Add(ResourceStrings.GetString(82368669))
            Result.VbList.Add(ResourceStrings.GetString(82439184))
            Result.VbList.Add(ResourceStrings.GetString(82439184))
            Result.VbList.Add(ResourceStrings.GetString(82439184))
            Result.VbList.Add(ResourceStrings.GetString(82439184))
            Result.VbList.Add(ResourceStrings.GetString(82442369))
            Result.VbList.Add(ResourceStrings.GetString(82442339))
            Result.VbList.Add(ResourceStrings.GetString(82442309))
            Result.VbList.Add(ResourceStrings.GetString(82442279))
            Result.VbList.Add(ResourceStrings.GetString(82442745))
            Result.VbList.Add(ResourceStrings.GetString(82442715))
            Result.VbList.Add(ResourceStrings.GetString(82437954))
            Result.VbList.Add(ResourceStrings.GetString(82437924))
            Result.VbList.Add(ResourceStrings.GetString(82437894))
            Result.VbList.Add(ResourceStrings.GetString(82442932))
            Result.VbList.Add(ResourceStrings.GetString(82442902))
            Result.VbList.Add(ResourceStrings.GetString(82442856))
            Result.VbList.Add(ResourceStrings.GetString(82443206))
            Result.VbList.Add(ResourceStrings.GetString(82443134))
            Result.VbList.Add(ResourceStrings.GetString(82443088))
            Result.VbList.Add(ResourceStrings.GetString(82443058))
            Result.VbList.Add(ResourceStrings.GetString(82443498))
            Result.VbList.Add(ResourceStrings.GetString(82443468))
            Result.VbList.Add(ResourceStrings.GetString(82443438))
            Result.VbList.Add(ResourceStrings.GetString(82443366))
            Result.VbList.Add(ResourceStrings.GetString(82443320))
            Result.VbList.Add(ResourceStrings.GetString(82443290))
            Result.VbList.Add(ResourceStrings.GetString(82443730))
            Result.VbList.Add(ResourceStrings.GetString(82443700))
            Result.VbList.Add(ResourceStrings.GetString(82442826))
            Result.VbList.Add(ResourceStrings.GetString(82442754))
            Result.VbList.Add(ResourceStrings.GetString(82443236))
            Result.VbList.Add(ResourceStrings.GetString(82443670))
            Result.VbList.Add(ResourceStrings.GetString(82443584))
            Result.VbList.Add(ResourceStrings.GetString(82443557))
            Result.VbList.Add(ResourceStrings.GetString(82443526))
            Result.VbList.Add(ResourceStrings.GetString(82443952))
            Result.VbList.Add(ResourceStrings.GetString(82443925))
            Result.VbList.Add(ResourceStrings.GetString(82400819))
            Result.VbList.Add(ResourceStrings.GetString(82400788))
            Result.VbList.Add(ResourceStrings.GetString(82401257))
            Result.VbList.Add(ResourceStrings.GetString(82439184))
            Result.VbList.Add(ResourceStrings.GetString(82365938))
            Result.VbList.Add(ResourceStrings.GetString(82365889))
            Result.VbList.Add(ResourceStrings.GetString(82365852))

            Try
                ' Request sends the whole list in one packet and blocks until a reply arrives or
                ' the retries run out. The Finally closes the UDP socket whether the request
                ' succeeds or throws, and the exception still travels on to the outer
                ' SnmpException handler.
                Resposta = Target2.Request(Result, Param)
            Finally
                Target2.Close()
            End Try
            _logger.TraceLog(ResourceStrings.GetString(82361478), ResourceStrings.GetString(82379712))

            ' SourceName and SupplySource are set from the same resource string. SourceName goes
            ' to WriteXMLData and SaveInventoryReport, and SupplySource goes to each
            ' SaveSupplyLevel call.
            SourceName = ResourceStrings.GetString(82364652)
            ' InfoSerialNumber is a fixed resource string, not a value read from the device. It is
            ' passed to every save call and also appears in the headings of the supply error
            ' traces.
            InfoSerialNumber = ResourceStrings.GetString(82361478)
            ' Each read goes through two late-bound CallByName property gets on the reply, the
            ' second one indexed, then takes .Value.ToString(). This needs Option Strict Off,
            ' because the result is Object and .Value is resolved at run time. Position 1 gives
            ' the description that is repeated in every report line.
            DeviceDescription = CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1).Value.ToString()
            Dim CatalogNumber As String = CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3).Value.ToString()
            Dim DefaultPaperType As String = CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4).Value.ToString()
            ' Spaces are removed before HexToString, so a reply value printed as "0A 1B 2C" is
            ' passed as "0A1B2C". MediaDescription below goes through the same two steps with
            ' position 6.
            Dim MediaInstalled As String = HexToString(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5).Value.ToString().Replace(" ", String.Empty))
            Dim MediaDescription As String = HexToString(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6).Value.ToString().Replace(" ", String.Empty))
            ' The split on ";" must yield at least two parts, or AuxiliaryScanner(1) throws.
            ' Only the first comma-separated part of the second field is used, in
            ' SaveInventoryReport. Split always returns at least one element, so index 0
            ' exists even without a comma.
            Dim AuxiliaryScanner() As String = CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8).Value.ToString().Split(";"c)
            Dim AuxiliarJCstatusJobID() As String = AuxiliaryScanner(1).Split(","c)
            _logger.TraceLog(ResourceStrings.GetString(82361478), ResourceStrings.GetString(82379703))

            ' Positions 9 to 14 are read as text and converted with CInt. A reply of "1234"
            ' becomes 1234, but empty or non-numeric text throws InvalidCastException and a value
            ' above Integer.MaxValue throws OverflowException. Neither is an SnmpException, so
            ' both end the method without the error-log entry.
            TotalCounter = CInt(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9).Value.ToString())
            BlackCounter = CInt(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10).Value.ToString())
            ColorCounter = CInt(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11).Value.ToString())
            BlackCopies = CInt(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12).Value.ToString())
            ColorCopies = CInt(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13).Value.ToString())
            ExtraCounter = CInt(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14).Value.ToString())
            ' WorkTime comes from position 55, the last of the five identical entries in the
            ' request list.
            Dim WorkTime As Integer = CInt(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 55).Value.ToString())
            ' These are plain differences of the counters just read. With TotalCounter 1000,
            ' BlackCounter 600, ColorCounter 400, BlackCopies 300 and ColorCopies 200, TotalOnTime
            ' is 500, Print_OnTime is 500, Copy_OnTime is 300 and Copy_WorkTime is 200. Nothing
            ' clamps the results, so a copy count larger than its counter gives a negative number
            ' in the report.
            TotalOnTime = BlackCopies + ColorCopies
            Dim Print_OnTime As Integer = TotalCounter - TotalOnTime
            Dim Copy_OnTime As Integer = BlackCounter - BlackCopies
            Dim Copy_WorkTime As Integer = ColorCounter - ColorCopies
            ' ScanCicles does not come from the main reply. It is the sum of two further queries
            ' made through QueryValueInt with the same address, community and version, so each
            ' poll contacts the device at least three times.
            Dim ScanCicles As Integer = QueryValueInt(Address, CommunityRead, Versao, ResourceStrings.GetString(82365696)) + QueryValueInt(Address, CommunityRead, Versao, ResourceStrings.GetString(82366175))
            _logger.TraceLog(ResourceStrings.GetString(82361478), ResourceStrings.GetString(82379679))

            DeviceStatus = CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7).Value.ToString()
            Select Case DeviceStatus
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            ' Each report line is device name, serial, CurrentDate and description joined by the
            ' separator string, followed by a metric label string and the value. The label takes
            ' the place of a fourth separator. The thirteen lines are always added in this fixed
            ' order, and consumers reading _reportLines see them in that order.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CurrentDate & ResourceStrings.GetString(82438990) & DeviceDescription & ResourceStrings.GetString(82436922) & CStr(TotalCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CurrentDate & ResourceStrings.GetString(82438990) & DeviceDescription & ResourceStrings.GetString(82443894) & CStr(BlackCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CurrentDate & ResourceStrings.GetString(82438990) & DeviceDescription & ResourceStrings.GetString(82443870) & CStr(ColorCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CurrentDate & ResourceStrings.GetString(82438990) & DeviceDescription & ResourceStrings.GetString(82380222) & CStr(BlackCopies))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CurrentDate & ResourceStrings.GetString(82438990) & DeviceDescription & ResourceStrings.GetString(82380196) & CStr(ColorCopies))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CurrentDate & ResourceStrings.GetString(82438990) & DeviceDescription & ResourceStrings.GetString(82380239) & CStr(TotalOnTime))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CurrentDate & ResourceStrings.GetString(82438990) & DeviceDescription & ResourceStrings.GetString(82379870) & CStr(Print_OnTime))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CurrentDate & ResourceStrings.GetString(82438990) & DeviceDescription & ResourceStrings.GetString(82380173) & CStr(Copy_OnTime))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CurrentDate & ResourceStrings.GetString(82438990) & DeviceDescription & ResourceStrings.GetString(82380147) & CStr(Copy_WorkTime))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CurrentDate & ResourceStrings.GetString(82438990) & DeviceDescription & ResourceStrings.GetString(82437526) & CStr(ExtraCounter))
            ' This value is computed in place rather than read from the reply; with TotalCounter
            ' 1000 and ExtraCounter 50 the line carries 950.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CurrentDate & ResourceStrings.GetString(82438990) & DeviceDescription & ResourceStrings.GetString(82437538) & CStr(TotalCounter - ExtraCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CurrentDate & ResourceStrings.GetString(82438990) & DeviceDescription & ResourceStrings.GetString(82381431) & CStr(WorkTime))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CurrentDate & ResourceStrings.GetString(82438990) & DeviceDescription & ResourceStrings.GetString(82437485) & CStr(ScanCicles))
            _logger.TraceLog(ResourceStrings.GetString(82361478), ResourceStrings.GetString(82379655))

            ' The supply fields are reset before the first block so that the first block's error
            ' traces have defined values to print. Later blocks do not reset them.
            Try
                SupplyDescription = String.Empty
                SupplyDetail = String.Empty
                SupplyPartNumber = String.Empty
                SupplyType = String.Empty
                SupplyColor = String.Empty
                SupplyPercent = 0
                ' DeviceSerialNumber and InfoSysName are copies of _deviceSerial and
                ' DeviceDescription. They keep the detail lines and SaveSupplyLevel calls in the
                ' same column layout as the report lines.
                DeviceSerialNumber = _deviceSerial
                InfoSysName = DeviceDescription
                SupplySource = ResourceStrings.GetString(82364652)

                ' Each of the twelve blocks has the same shape: read a description field, split
                ' it, set the type and color, compute a percentage from the two positions after
                ' the description, add a detail line, then save. A block's own Catch logs and
                ' moves on, so one unreadable supply does not stop the next.
                Try
                    ' The description text is trimmed and one resource string is replaced by
                    ' another. Commas then become spaces and the result is split on ";". A reply
                    ' of "Name, A;P-1" becomes "Name  A;P-1" and splits into "Name  A" and "P-1".
                    ' The comma replacement keeps the commas out of the fields.
                    SupplyFields = CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19).Value.ToString().Trim().Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    SupplyDescription = SupplyFields(0)
                    SupplyDetail = String.Empty
                    ' Only the four toner blocks read SupplyFields(1). A description with no ";"
                    ' throws IndexOutOfRangeException here, and that toner is skipped, with no
                    ' detail line and no save.
                    SupplyPartNumber = SupplyFields(1)
                    SupplyType = _dh.Toner
                    SupplyColor = _dh.Color_Black
                    ' VB's "/" divides as Double, so the percentage is current divided by maximum
                    ' times 100, rounded by CInt. With position 21 at 37 and position 20 at 50 the
                    ' result is 74. With 1 and 40 the result is 2.5, which CInt rounds to even,
                    ' giving 2. A maximum of 0 gives Infinity or NaN, and CInt then throws
                    ' OverflowException, which skips this supply through the Catch. Negative
                    ' replies pass through as negative percentages.
                    SupplyPercent = CInt(CInt(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 21).Value.ToString()) / CInt(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 20).Value.ToString()) * 100)
                    ' A detail line has eleven fields in this order: name, serial, ProcessDate,
                    ' description, a page counter, supply description, part number, detail (always
                    ' empty here), type, percent and color. The counter column uses TotalCounter
                    ' for black toner.
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & DeviceSerialNumber & ResourceStrings.GetString(82438990) & ProcessDate & ResourceStrings.GetString(82438990) & InfoSysName & ResourceStrings.GetString(82438990) & CStr(TotalCounter) & ResourceStrings.GetString(82438990) & SupplyDescription & ResourceStrings.GetString(82438990) & SupplyPartNumber & ResourceStrings.GetString(82438990) & SupplyDetail & ResourceStrings.GetString(82438990) & SupplyType & ResourceStrings.GetString(82438990) & CStr(SupplyPercent) & ResourceStrings.GetString(82438990) & SupplyColor)
                    ' The detail line is added before SaveSupplyLevel runs. If the save throws,
                    ' the line for this supply remains in _detailLines even though the record was
                    ' not stored.
                    SaveSupplyLevel(_deviceName, DeviceSerialNumber, ProcessDate, InfoSerialNumber, SupplySource, InfoSysName, SupplyType, SupplyColor, SupplyDescription, TotalCounter, SupplyPartNumber, SupplyPercent)
                Catch ex As Exception
                    ' The three traces share a heading built from InfoSerialNumber and
                    ' InfoSysName, and the last one carries the exception message.
                    ' SupplyDescription and SupplyColor are reassigned partway through each block,
                    ' so a failure while reading the description field shows values left by the
                    ' previous supply. For the first supply it shows the empty defaults.
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ResourceStrings.GetString(82438937) & SupplyDescription & ResourceStrings.GetString(82414465) & SupplyColor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ResourceStrings.GetString(82439418) & InfoSerialNumber & ResourceStrings.GetString(82414465) & InfoSysName)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ex.Message)
                End Try

                ' Cyan toner reads its description at position 22 and its level from positions 24
                ' over 23. It reports and saves ColorCounter rather than TotalCounter.
                Try
                    SupplyFields = CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 22).Value.ToString().Trim().Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    SupplyDescription = SupplyFields(0)
                    SupplyDetail = String.Empty
                    SupplyPartNumber = SupplyFields(1)
                    SupplyType = _dh.Toner
                    SupplyColor = _dh.Color_Cyan
                    SupplyPercent = CInt(CInt(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 24).Value.ToString()) / CInt(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 23).Value.ToString()) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & DeviceSerialNumber & ResourceStrings.GetString(82438990) & ProcessDate & ResourceStrings.GetString(82438990) & InfoSysName & ResourceStrings.GetString(82438990) & CStr(ColorCounter) & ResourceStrings.GetString(82438990) & SupplyDescription & ResourceStrings.GetString(82438990) & SupplyPartNumber & ResourceStrings.GetString(82438990) & SupplyDetail & ResourceStrings.GetString(82438990) & SupplyType & ResourceStrings.GetString(82438990) & CStr(SupplyPercent) & ResourceStrings.GetString(82438990) & SupplyColor)
                    SaveSupplyLevel(_deviceName, DeviceSerialNumber, ProcessDate, InfoSerialNumber, SupplySource, InfoSysName, SupplyType, SupplyColor, SupplyDescription, ColorCounter, SupplyPartNumber, SupplyPercent)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ResourceStrings.GetString(82438937) & SupplyDescription & ResourceStrings.GetString(82414465) & SupplyColor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ResourceStrings.GetString(82439418) & InfoSerialNumber & ResourceStrings.GetString(82414465) & InfoSysName)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ex.Message)
                End Try

                ' Magenta toner uses positions 25 to 27 and, like cyan, records ColorCounter in
                ' its detail line and save.
                Try
                    SupplyFields = CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 25).Value.ToString().Trim().Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    SupplyDescription = SupplyFields(0)
                    SupplyDetail = String.Empty
                    SupplyPartNumber = SupplyFields(1)
                    SupplyType = _dh.Toner
                    SupplyColor = _dh.Color_Magenta
                    SupplyPercent = CInt(CInt(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 27).Value.ToString()) / CInt(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 26).Value.ToString()) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & DeviceSerialNumber & ResourceStrings.GetString(82438990) & ProcessDate & ResourceStrings.GetString(82438990) & InfoSysName & ResourceStrings.GetString(82438990) & CStr(ColorCounter) & ResourceStrings.GetString(82438990) & SupplyDescription & ResourceStrings.GetString(82438990) & SupplyPartNumber & ResourceStrings.GetString(82438990) & SupplyDetail & ResourceStrings.GetString(82438990) & SupplyType & ResourceStrings.GetString(82438990) & CStr(SupplyPercent) & ResourceStrings.GetString(82438990) & SupplyColor)
                    SaveSupplyLevel(_deviceName, DeviceSerialNumber, ProcessDate, InfoSerialNumber, SupplySource, InfoSysName, SupplyType, SupplyColor, SupplyDescription, ColorCounter, SupplyPartNumber, SupplyPercent)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ResourceStrings.GetString(82438937) & SupplyDescription & ResourceStrings.GetString(82414465) & SupplyColor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ResourceStrings.GetString(82439418) & InfoSerialNumber & ResourceStrings.GetString(82414465) & InfoSysName)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ex.Message)
                End Try

                ' Yellow toner uses positions 28 to 30 and records ColorCounter.
                Try
                    SupplyFields = CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 28).Value.ToString().Trim().Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    SupplyDescription = SupplyFields(0)
                    SupplyDetail = String.Empty
                    SupplyPartNumber = SupplyFields(1)
                    SupplyType = _dh.Toner
                    SupplyColor = _dh.Color_Yellow
                    SupplyPercent = CInt(CInt(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 30).Value.ToString()) / CInt(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 29).Value.ToString()) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & DeviceSerialNumber & ResourceStrings.GetString(82438990) & ProcessDate & ResourceStrings.GetString(82438990) & InfoSysName & ResourceStrings.GetString(82438990) & CStr(ColorCounter) & ResourceStrings.GetString(82438990) & SupplyDescription & ResourceStrings.GetString(82438990) & SupplyPartNumber & ResourceStrings.GetString(82438990) & SupplyDetail & ResourceStrings.GetString(82438990) & SupplyType & ResourceStrings.GetString(82438990) & CStr(SupplyPercent) & ResourceStrings.GetString(82438990) & SupplyColor)
                    SaveSupplyLevel(_deviceName, DeviceSerialNumber, ProcessDate, InfoSerialNumber, SupplySource, InfoSysName, SupplyType, SupplyColor, SupplyDescription, ColorCounter, SupplyPartNumber, SupplyPercent)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ResourceStrings.GetString(82438937) & SupplyDescription & ResourceStrings.GetString(82414465) & SupplyColor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ResourceStrings.GetString(82439418) & InfoSerialNumber & ResourceStrings.GetString(82414465) & InfoSysName)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ex.Message)
                End Try

                ' The black drum reads positions 43 to 45, which are further down the request list
                ' than the other drums at 31 to 39. Its index numbers do not follow the order of
                ' the blocks. It records TotalCounter.
                Try
                    SupplyFields = CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 43).Value.ToString().Trim().Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    SupplyDescription = SupplyFields(0)
                    SupplyDetail = String.Empty
                    ' Non-toner blocks set an empty part number and read only SupplyFields(0), so
                    ' a description without ";" does not fail in these blocks.
                    SupplyPartNumber = String.Empty
                    SupplyType = _dh.Drum_Photoconductor
                    SupplyColor = _dh.Color_Black
                    SupplyPercent = CInt(CInt(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 45).Value.ToString()) / CInt(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 44).Value.ToString()) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & DeviceSerialNumber & ResourceStrings.GetString(82438990) & ProcessDate & ResourceStrings.GetString(82438990) & InfoSysName & ResourceStrings.GetString(82438990) & CStr(TotalCounter) & ResourceStrings.GetString(82438990) & SupplyDescription & ResourceStrings.GetString(82438990) & SupplyPartNumber & ResourceStrings.GetString(82438990) & SupplyDetail & ResourceStrings.GetString(82438990) & SupplyType & ResourceStrings.GetString(82438990) & CStr(SupplyPercent) & ResourceStrings.GetString(82438990) & SupplyColor)
                    SaveSupplyLevel(_deviceName, DeviceSerialNumber, ProcessDate, InfoSerialNumber, SupplySource, InfoSysName, SupplyType, SupplyColor, SupplyDescription, TotalCounter, SupplyPartNumber, SupplyPercent)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ResourceStrings.GetString(82438937) & SupplyDescription & ResourceStrings.GetString(82414465) & SupplyColor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ResourceStrings.GetString(82439418) & InfoSerialNumber & ResourceStrings.GetString(82414465) & InfoSysName)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ex.Message)
                End Try

                ' The cyan drum reads positions 31 to 33 and records TotalCounter, unlike cyan
                ' toner, which records ColorCounter.
                Try
                    SupplyFields = CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 31).Value.ToString().Trim().Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    SupplyDescription = SupplyFields(0)
                    SupplyDetail = String.Empty
                    SupplyPartNumber = String.Empty
                    SupplyType = _dh.Drum_Photoconductor
                    SupplyColor = _dh.Color_Cyan
                    SupplyPercent = CInt(CInt(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 33).Value.ToString()) / CInt(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 32).Value.ToString()) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & DeviceSerialNumber & ResourceStrings.GetString(82438990) & ProcessDate & ResourceStrings.GetString(82438990) & InfoSysName & ResourceStrings.GetString(82438990) & CStr(TotalCounter) & ResourceStrings.GetString(82438990) & SupplyDescription & ResourceStrings.GetString(82438990) & SupplyPartNumber & ResourceStrings.GetString(82438990) & SupplyDetail & ResourceStrings.GetString(82438990) & SupplyType & ResourceStrings.GetString(82438990) & CStr(SupplyPercent) & ResourceStrings.GetString(82438990) & SupplyColor)
                    SaveSupplyLevel(_deviceName, DeviceSerialNumber, ProcessDate, InfoSerialNumber, SupplySource, InfoSysName, SupplyType, SupplyColor, SupplyDescription, TotalCounter, SupplyPartNumber, SupplyPercent)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ResourceStrings.GetString(82438937) & SupplyDescription & ResourceStrings.GetString(82414465) & SupplyColor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ResourceStrings.GetString(82439418) & InfoSerialNumber & ResourceStrings.GetString(82414465) & InfoSysName)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ex.Message)
                End Try

                ' The magenta drum reads positions 34 to 36 and records ColorCounter.
                Try
                    SupplyFields = CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 34).Value.ToString().Trim().Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    SupplyDescription = SupplyFields(0)
                    SupplyDetail = String.Empty
                    SupplyPartNumber = String.Empty
                    SupplyType = _dh.Drum_Photoconductor
                    SupplyColor = _dh.Color_Magenta
                    SupplyPercent = CInt(CInt(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 36).Value.ToString()) / CInt(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 35).Value.ToString()) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & DeviceSerialNumber & ResourceStrings.GetString(82438990) & ProcessDate & ResourceStrings.GetString(82438990) & InfoSysName & ResourceStrings.GetString(82438990) & CStr(ColorCounter) & ResourceStrings.GetString(82438990) & SupplyDescription & ResourceStrings.GetString(82438990) & SupplyPartNumber & ResourceStrings.GetString(82438990) & SupplyDetail & ResourceStrings.GetString(82438990) & SupplyType & ResourceStrings.GetString(82438990) & CStr(SupplyPercent) & ResourceStrings.GetString(82438990) & SupplyColor)
                    SaveSupplyLevel(_deviceName, DeviceSerialNumber, ProcessDate, InfoSerialNumber, SupplySource, InfoSysName, SupplyType, SupplyColor, SupplyDescription, ColorCounter, SupplyPartNumber, SupplyPercent)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ResourceStrings.GetString(82438937) & SupplyDescription & ResourceStrings.GetString(82414465) & SupplyColor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ResourceStrings.GetString(82439418) & InfoSerialNumber & ResourceStrings.GetString(82414465) & InfoSysName)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ex.Message)
                End Try

                ' The yellow drum reads positions 37 to 39 and records ColorCounter.
                Try
                    SupplyFields = CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 37).Value.ToString().Trim().Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    SupplyDescription = SupplyFields(0)
                    SupplyDetail = String.Empty
                    SupplyPartNumber = String.Empty
                    SupplyType = _dh.Drum_Photoconductor
                    SupplyColor = _dh.Color_Yellow
                    SupplyPercent = CInt(CInt(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 39).Value.ToString()) / CInt(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 38).Value.ToString()) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & DeviceSerialNumber & ResourceStrings.GetString(82438990) & ProcessDate & ResourceStrings.GetString(82438990) & InfoSysName & ResourceStrings.GetString(82438990) & CStr(ColorCounter) & ResourceStrings.GetString(82438990) & SupplyDescription & ResourceStrings.GetString(82438990) & SupplyPartNumber & ResourceStrings.GetString(82438990) & SupplyDetail & ResourceStrings.GetString(82438990) & SupplyType & ResourceStrings.GetString(82438990) & CStr(SupplyPercent) & ResourceStrings.GetString(82438990) & SupplyColor)
                    SaveSupplyLevel(_deviceName, DeviceSerialNumber, ProcessDate, InfoSerialNumber, SupplySource, InfoSysName, SupplyType, SupplyColor, SupplyDescription, ColorCounter, SupplyPartNumber, SupplyPercent)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ResourceStrings.GetString(82438937) & SupplyDescription & ResourceStrings.GetString(82414465) & SupplyColor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ResourceStrings.GetString(82439418) & InfoSerialNumber & ResourceStrings.GetString(82414465) & InfoSysName)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ex.Message)
                End Try

                ' The fuser reads positions 40 to 42, uses _dh.Color_Na as its color and records
                ' ColorCounter.
                Try
                    SupplyFields = CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 40).Value.ToString().Trim().Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    SupplyDescription = SupplyFields(0)
                    SupplyDetail = String.Empty
                    SupplyPartNumber = String.Empty
                    SupplyType = _dh.Fuser
                    SupplyColor = _dh.Color_Na
                    SupplyPercent = CInt(CInt(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 42).Value.ToString()) / CInt(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 41).Value.ToString()) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & DeviceSerialNumber & ResourceStrings.GetString(82438990) & ProcessDate & ResourceStrings.GetString(82438990) & InfoSysName & ResourceStrings.GetString(82438990) & CStr(ColorCounter) & ResourceStrings.GetString(82438990) & SupplyDescription & ResourceStrings.GetString(82438990) & SupplyPartNumber & ResourceStrings.GetString(82438990) & SupplyDetail & ResourceStrings.GetString(82438990) & SupplyType & ResourceStrings.GetString(82438990) & CStr(SupplyPercent) & ResourceStrings.GetString(82438990) & SupplyColor)
                    SaveSupplyLevel(_deviceName, DeviceSerialNumber, ProcessDate, InfoSerialNumber, SupplySource, InfoSysName, SupplyType, SupplyColor, SupplyDescription, ColorCounter, SupplyPartNumber, SupplyPercent)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ResourceStrings.GetString(82438937) & SupplyDescription & ResourceStrings.GetString(82414465) & SupplyColor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ResourceStrings.GetString(82439418) & InfoSerialNumber & ResourceStrings.GetString(82414465) & InfoSysName)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ex.Message)
                End Try

                ' Waste toner reads positions 46 to 48, with no color, and records TotalCounter.
                Try
                    SupplyFields = CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 46).Value.ToString().Trim().Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    SupplyDescription = SupplyFields(0)
                    SupplyDetail = String.Empty
                    SupplyPartNumber = String.Empty
                    SupplyType = _dh.Waste_Toner
                    SupplyColor = _dh.Color_Na
                    SupplyPercent = CInt(CInt(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 48).Value.ToString()) / CInt(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 47).Value.ToString()) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & DeviceSerialNumber & ResourceStrings.GetString(82438990) & ProcessDate & ResourceStrings.GetString(82438990) & InfoSysName & ResourceStrings.GetString(82438990) & CStr(TotalCounter) & ResourceStrings.GetString(82438990) & SupplyDescription & ResourceStrings.GetString(82438990) & SupplyPartNumber & ResourceStrings.GetString(82438990) & SupplyDetail & ResourceStrings.GetString(82438990) & SupplyType & ResourceStrings.GetString(82438990) & CStr(SupplyPercent) & ResourceStrings.GetString(82438990) & SupplyColor)
                    SaveSupplyLevel(_deviceName, DeviceSerialNumber, ProcessDate, InfoSerialNumber, SupplySource, InfoSysName, SupplyType, SupplyColor, SupplyDescription, TotalCounter, SupplyPartNumber, SupplyPercent)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ResourceStrings.GetString(82438937) & SupplyDescription & ResourceStrings.GetString(82414465) & SupplyColor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ResourceStrings.GetString(82439418) & InfoSerialNumber & ResourceStrings.GetString(82414465) & InfoSysName)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ex.Message)
                End Try

                ' This block reads positions 49 to 51 and records TotalCounter. The type comes
                ' from _dh through CStr, so whatever that member holds is turned into text before
                ' it goes into the line and the save.
                Try
                    SupplyFields = CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 49).Value.ToString().Trim().Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    SupplyDescription = SupplyFields(0)
                    SupplyDetail = String.Empty
                    SupplyPartNumber = String.Empty
                    SupplyType = CStr(_dh.Xerox_Transfer_Belt_Cleaner)
                    SupplyColor = _dh.Color_Na
                    SupplyPercent = CInt(CInt(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 51).Value.ToString()) / CInt(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 50).Value.ToString()) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & DeviceSerialNumber & ResourceStrings.GetString(82438990) & ProcessDate & ResourceStrings.GetString(82438990) & InfoSysName & ResourceStrings.GetString(82438990) & CStr(TotalCounter) & ResourceStrings.GetString(82438990) & SupplyDescription & ResourceStrings.GetString(82438990) & SupplyPartNumber & ResourceStrings.GetString(82438990) & SupplyDetail & ResourceStrings.GetString(82438990) & SupplyType & ResourceStrings.GetString(82438990) & CStr(SupplyPercent) & ResourceStrings.GetString(82438990) & SupplyColor)
                    SaveSupplyLevel(_deviceName, DeviceSerialNumber, ProcessDate, InfoSerialNumber, SupplySource, InfoSysName, SupplyType, SupplyColor, SupplyDescription, TotalCounter, SupplyPartNumber, SupplyPercent)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ResourceStrings.GetString(82438937) & SupplyDescription & ResourceStrings.GetString(82414465) & SupplyColor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ResourceStrings.GetString(82439418) & InfoSerialNumber & ResourceStrings.GetString(82414465) & InfoSysName)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ex.Message)
                End Try

                ' This block reads positions 52 to 54, the last supply positions in the request,
                ' and records TotalCounter like the previous one.
                Try
                    SupplyFields = CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 52).Value.ToString().Trim().Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    SupplyDescription = SupplyFields(0)
                    SupplyDetail = String.Empty
                    SupplyPartNumber = String.Empty
                    SupplyType = CStr(_dh.Xerox_Second_Bias_Transfer_Roll)
                    SupplyColor = _dh.Color_Na
                    SupplyPercent = CInt(CInt(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 54).Value.ToString()) / CInt(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 53).Value.ToString()) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & DeviceSerialNumber & ResourceStrings.GetString(82438990) & ProcessDate & ResourceStrings.GetString(82438990) & InfoSysName & ResourceStrings.GetString(82438990) & CStr(TotalCounter) & ResourceStrings.GetString(82438990) & SupplyDescription & ResourceStrings.GetString(82438990) & SupplyPartNumber & ResourceStrings.GetString(82438990) & SupplyDetail & ResourceStrings.GetString(82438990) & SupplyType & ResourceStrings.GetString(82438990) & CStr(SupplyPercent) & ResourceStrings.GetString(82438990) & SupplyColor)
                    SaveSupplyLevel(_deviceName, DeviceSerialNumber, ProcessDate, InfoSerialNumber, SupplySource, InfoSysName, SupplyType, SupplyColor, SupplyDescription, TotalCounter, SupplyPartNumber, SupplyPercent)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ResourceStrings.GetString(82438937) & SupplyDescription & ResourceStrings.GetString(82414465) & SupplyColor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ResourceStrings.GetString(82439418) & InfoSerialNumber & ResourceStrings.GetString(82414465) & InfoSysName)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & InfoSerialNumber & ResourceStrings.GetString(82413855) & InfoSysName, ex.Message)
                End Try
            Catch ex As Exception

            End Try

            ' Alerts and events are fetched only after all supplies are processed. Each fetch
            ' takes the same address, community and version. The events call also receives the
            ' description, name, serial and TotalCounter read above, so it can only run once those
            ' values exist.
            Alertas = GetDeviceAlerts(Address, CommunityRead, Versao)
            ' An exception thrown by either alert call is not caught by the nearby Try blocks.
            ' Unless it is an SnmpException, it leaves the method before the XML and inventory
            ' output.
            Eventos = _deviceEvents.GetDeviceAlerts(Address, CommunityRead, Versao, DeviceDescription, _deviceName, _deviceSerial, TotalCounter)

            Try
                ' WriteXMLData runs before SaveInventoryReport in one Try, so a failure in the
                ' XML step also skips the inventory save. Both failures are logged under the
                ' same heading.
                Call WriteXMLData(Address, CommunityRead, Versao, SourceName, InfoSerialNumber, DeviceDescription, CurrentDate)
                ' SaveInventoryReport receives the media fields already converted through
                ' HexToString, the first comma part of the second ";" part of position 8, and an
                ' empty string as its ninth argument. It also receives the LeadingZero and
                ' IPVersion resource strings.
                SaveInventoryReport(_deviceName, _deviceSerial, CurrentDate, SourceName, InfoSerialNumber, DeviceDescription, AuxiliarJCstatusJobID(0), DefaultPaperType, String.Empty, MediaInstalled, MediaDescription, Address, CatalogNumber, LeadingZero, IPVersion)
            Catch ex As Exception
                ' A failure in the output step is written to _errorLog as a block framed by
                ' asterisk lines, with a tagged step name and the exception message, each line
                ' stamped with the current time. GravaLogError is then called.
                _errorLog.Add("***********************")
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & "-->GravaDados")
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & "-->Erro - " & ex.Message)
                _errorLog.Add("***********************")
                Call GravaLogError()
            End Try

        Catch ex As SnmpException
            ' The SnmpException block also records Address, so a failed poll can be matched to its
            ' device. Its timestamps are taken separately for each line and can differ by a
            ' second.
            _errorLog.Add("***********************")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & "-->GetData")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & "-->Erro - " & Address)
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & "-->Erro - " & ex.Message)
            _errorLog.Add("***********************")
            ' GravaLogError runs after the four lines are added, as in the output-step handler,
            ' and the method then returns normally with no value to signal the failure.
            Call GravaLogError()
        End Try

    End Sub
End Class
