' Polls a printer over SNMP and turns the answers into report lines, persisted records and alert
' lists held on GetData. PollDevice49 and PollDeviceExtended send one batched Get of eleven
' entries, read the answers by position, and add separate single-value queries for extra counters.
' PollDeviceFromText fetches every value with its own QueryValueText or QueryValueInt call
' instead. Each routine clears and refills the shared _reportLines list, calls WriteXMLData and
' SaveInventoryReport, and sets Alertas and Eventos. Failures go to _errorLog and are flushed with
' GravaLogError, and Option Strict Off is what permits the late-bound CallByName reads and the
' implicit conversions used throughout.
Option Strict Off
Option Explicit On

Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Sends one eleven-entry Get, maps the positional answers to fields, writes four report lines
    ''' and persists them. Only SnmpException is caught at this level, so any other exception, such
    ''' as a failed CInt conversion, leaves the method and goes to the caller.
    ''' </summary>
    Private Sub PollDevice49(ByVal ip As String, ByVal comunidade As String, ByVal versaoSNMP As String, ByVal updateDBDevices As Boolean)

        Try
            ' DeviceHomolog is set before any network work, so it keeps this value even when the
            ' poll later fails.
            DeviceHomolog = ResourceStrings.GetString(82437252)
            Dim objRequisicao As Object
            Dim objPdu As Pdu
            Dim destination, packTime, Status, Status1 As String
            Dim param As AgentParameters
            Dim security As String
            Dim totalPages As Integer
            Dim version As String
            ' The community string is wrapped in an OctetString for AgentParameters, and those
            ' parameters go with the request below.
            Dim oct As OctetString = New OctetString(comunidade)
            param = New AgentParameters(oct)
            Dim printerName As String = ResourceStrings.GetString(82439336)
            Dim printerModel As String = ResourceStrings.GetString(82437233)

            ' packTime is captured once, so every report line, the XML write and the inventory
            ' record for this poll carry the same timestamp.
            packTime = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim hora As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Clearing first stops lines from a previously polled device from mixing with this
            ' device's lines.
            _reportLines.Clear()
            '
            ' check the version
            '
            Select Case versaoSNMP.ToUpper.Trim
                ' The version text is upper-cased and trimmed before the match, so letter case and
                ' surrounding spaces in versaoSNMP make no difference. If no case matches,
                ' param.Version keeps whatever AgentParameters was built with. The packet created
                ' here is replaced by the return value of target.Request either way, so the
                ' lasting effect of this block is the version setting.
                Case ResourceStrings.GetString(82414588) : param.Version = SnmpVersion.Ver1 : objRequisicao = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568) : param.Version = SnmpVersion.Ver2 : objRequisicao = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564) : param.Version = SnmpVersion.Ver3 : objRequisicao = New SnmpV3Packet
            End Select

            ' Construct target
            Dim ipTarg As IpAddress = New IpAddress(ip)
            ' In SnmpSharpNet these arguments are port 161, a 2000 ms timeout and one retry. If no
            ' reply arrives within those attempts, Request raises an exception.
            Dim target As UdpTarget = New UdpTarget(ipTarg, 161, 2000, 1)

            ' A single Get carries all eleven entries, so one round trip returns every value read
            ' by position below.
            objPdu = New Pdu(PduType.Get)

            ' The order of these eleven Add calls fixes the positions read later. Position 0 feeds
            ' security, 1 destination, 2 managedCartridge, 3 printerVersion, 4 managedPages, 5
            ' markerLifeCount, 6 avaiPapper, 7 Status1, 8 totalPages, and 9 and 10 the second and
            ' third counters. Inserting or reordering an entry shifts every later position.
            objPdu.VbList.Add(ResourceStrings.GetString(82386066))
            objPdu.VbList.Add(ResourceStrings.GetString(82390088))
            objPdu.VbList.Add(ResourceStrings.GetString(82399042))
            objPdu.VbList.Add(ResourceStrings.GetString(82439233))
            objPdu.VbList.Add(ResourceStrings.GetString(82439209))
            objPdu.VbList.Add(ResourceStrings.GetString(82436187))
            objPdu.VbList.Add(ResourceStrings.GetString(82436163))
            objPdu.VbList.Add(ResourceStrings.GetString(82436139))
            objPdu.VbList.Add(ResourceStrings.GetString(82439498))
            objPdu.VbList.Add(ResourceStrings.GetString(82397360))
            objPdu.VbList.Add(ResourceStrings.GetString(82397317))

            Try
                ' objRequisicao now holds the returned packet as Object, which is why the reads
                ' below go through CallByName.
                objRequisicao = target.Request(objPdu, param)
            Finally
                ' Finally closes the socket whether Request returns or throws. A thrown exception
                ' still propagates to the outer handler.
                target.Close()
            End Try

            Status = String.Empty
            ' Each read is a three-step late-bound chain: a property of the response, an indexed
            ' property given the position, and a property of that item, then ToString. Position 7
            ' is the eighth entry added above. If the chain yields Nothing, ToString throws.
            Status1 = CallByName(CallByName(CallByName(objRequisicao, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Status starts empty and is set only when Status1 equals one of five resource values,
            ' each mapped to its own display value. An unmatched answer therefore reaches
            ' SaveInventoryReport as an empty string.
            Select Case Status1
                Case ResourceStrings.GetString(82437027) : Status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019) : Status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011) : Status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003) : Status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995) : Status = ResourceStrings.GetString(82436943)
            End Select

            ' Positions 0 to 6 are kept as text, unchanged, and passed on to WriteXMLData and
            ' SaveInventoryReport.
            security = CallByName(CallByName(CallByName(objRequisicao, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            destination = CallByName(CallByName(CallByName(objRequisicao, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim managedCartridge As String = CallByName(CallByName(CallByName(objRequisicao, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim printerVersion As String = CallByName(CallByName(CallByName(objRequisicao, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim managedPages As String = CallByName(CallByName(CallByName(objRequisicao, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim markerLifeCount As String = CallByName(CallByName(CallByName(objRequisicao, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim avaiPapper As String = CallByName(CallByName(CallByName(objRequisicao, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' CInt parses the reply text, so "1500" becomes 1500 and "2.5" rounds to the even
            ' value 2. A non-numeric reply raises InvalidCastException, which the SnmpException
            ' handler does not catch.
            totalPages = CInt(CallByName(CallByName(CallByName(objRequisicao, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim secondCounter As Integer = CInt(CallByName(CallByName(CallByName(objRequisicao, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim thirdCounter As Integer = CInt(CallByName(CallByName(CallByName(objRequisicao, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            ' Each QueryValueInt call is its own request. The sum is overflow-checked:
            ' 2,000,000,000 plus 200,000,000 exceeds Int32.MaxValue and raises OverflowException.
            Dim summedCounter As Integer = QueryValueInt(ip, comunidade, versaoSNMP, ResourceStrings.GetString(82397211)) + QueryValueInt(ip, comunidade, versaoSNMP, ResourceStrings.GetString(82397679))
            version = ResourceStrings.GetString(82391832)

            ' Each line joins device name, serial, packTime and destination with the same
            ' separator, then appends a counter label and its value. With totalPages 1500, this
            ' line ends with its label followed by "1500". The order of the Add calls is the order
            ' of the output.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + packTime + ResourceStrings.GetString(82438990) + destination + ResourceStrings.GetString(82436922) + CStr(totalPages))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + packTime + ResourceStrings.GetString(82438990) + destination + ResourceStrings.GetString(82437538) + CStr(secondCounter))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + packTime + ResourceStrings.GetString(82438990) + destination + ResourceStrings.GetString(82437526) + CStr(thirdCounter))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + packTime + ResourceStrings.GetString(82438990) + destination + ResourceStrings.GetString(82396728) + CStr(summedCounter))

            ' QueryPrinterStatus is called with the same connection arguments after the report
            ' lines are built and before anything is persisted.
            QueryPrinterStatus(ip, comunidade, versaoSNMP)

            Try
                ' The inner Try isolates persistence. If WriteXMLData throws, SaveInventoryReport
                ' is skipped, the error is logged, and execution still continues to the alert
                ' collection.
                WriteXMLData(ip, comunidade, versaoSNMP, version, security, destination, packTime)
                SaveInventoryReport(_deviceName, _
                        _deviceSerial, _
                        packTime, _
                        version, _
                        security, _
                        destination, _
                        managedCartridge, _
                        managedPages, _
                        Status, _
                        avaiPapper, _
                        markerLifeCount, _
                        ip, _
                        printerVersion, _
                        printerName, _
                        printerModel)
            Catch ex As Exception
                '-------------------
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' The log entry is framed by one separator string at the start and end. Between
                ' them are two timestamped lines, the second carrying ex.Message. GravaLogError
                ' runs only after all four are added.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alerts come from two sources: this class's GetDeviceAlerts, and _deviceEvents, which
            ' also receives destination, name, serial and totalPages. Both run even when
            ' persistence failed.
            Alertas = GetDeviceAlerts(ip, comunidade, versaoSNMP)

            Eventos = _deviceEvents.GetDeviceAlerts(ip, comunidade, versaoSNMP, destination, _deviceName, _deviceSerial, totalPages)

        Catch ex As SnmpSharpNet.SnmpException
            '-----------------------
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' This handler also records ip, so the entry names the device. Nothing after the
            ' failing step runs, so Alertas and Eventos are not assigned by this call.
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82395235))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same steps as PollDevice49, adding one extra counter query and a fifth report
    ''' line. Because both read the same positions from the same eleven entries, a change to the
    ''' request list must be made in both to keep the indexes right.
    ''' </summary>
    Private Sub PollDeviceExtended(ByVal ip As String, ByVal comunidade As String, ByVal versaoSNMP As String, ByVal updateDBDevices As Boolean)

        Try
            DeviceHomolog = ResourceStrings.GetString(82437252)
            Dim objRequisicao As Object
            Dim objPdu As Pdu
            Dim destination, packTime, Status, Status1 As String
            Dim param As AgentParameters
            Dim security As String
            Dim totalPages As Integer
            Dim version As String
            Dim oct As OctetString = New OctetString(comunidade)
            param = New AgentParameters(oct)
            Dim printerName As String = ResourceStrings.GetString(82439336)
            Dim printerModel As String = ResourceStrings.GetString(82437233)

            packTime = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim hora As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            '
            ' check the version
            '
            Select Case versaoSNMP.ToUpper.Trim
                Case ResourceStrings.GetString(82414588) : param.Version = SnmpVersion.Ver1 : objRequisicao = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568) : param.Version = SnmpVersion.Ver2 : objRequisicao = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564) : param.Version = SnmpVersion.Ver3 : objRequisicao = New SnmpV3Packet
            End Select

            ' Construct target
            Dim ipTarg As IpAddress = New IpAddress(ip)
            Dim target As UdpTarget = New UdpTarget(ipTarg, 161, 2000, 1)

            objPdu = New Pdu(PduType.Get)

            objPdu.VbList.Add(ResourceStrings.GetString(82386066))
            objPdu.VbList.Add(ResourceStrings.GetString(82390088))
            objPdu.VbList.Add(ResourceStrings.GetString(82399042))
            objPdu.VbList.Add(ResourceStrings.GetString(82439233))
            objPdu.VbList.Add(ResourceStrings.GetString(82439209))
            objPdu.VbList.Add(ResourceStrings.GetString(82436187))
            objPdu.VbList.Add(ResourceStrings.GetString(82436163))
            objPdu.VbList.Add(ResourceStrings.GetString(82436139))
            objPdu.VbList.Add(ResourceStrings.GetString(82439498))
            objPdu.VbList.Add(ResourceStrings.GetString(82397360))
            objPdu.VbList.Add(ResourceStrings.GetString(82397317))

            Try
                ' Same single round trip as in PollDevice49, and the socket is again closed in
                ' Finally.
                objRequisicao = target.Request(objPdu, param)
            Finally
                target.Close()
            End Try

            Status = String.Empty
            Status1 = CallByName(CallByName(CallByName(objRequisicao, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Select Case Status1
                Case ResourceStrings.GetString(82437027) : Status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019) : Status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011) : Status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003) : Status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995) : Status = ResourceStrings.GetString(82436943)
            End Select

            security = CallByName(CallByName(CallByName(objRequisicao, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            destination = CallByName(CallByName(CallByName(objRequisicao, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim managedCartridge As String = CallByName(CallByName(CallByName(objRequisicao, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim printerVersion As String = CallByName(CallByName(CallByName(objRequisicao, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim managedPages As String = CallByName(CallByName(CallByName(objRequisicao, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim markerLifeCount As String = CallByName(CallByName(CallByName(objRequisicao, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim avaiPapper As String = CallByName(CallByName(CallByName(objRequisicao, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Positions 8, 9 and 10 are converted with CInt here as well, so non-numeric replies
            ' escape the SnmpException handler.
            totalPages = CInt(CallByName(CallByName(CallByName(objRequisicao, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim secondCounter As Integer = CInt(CallByName(CallByName(CallByName(objRequisicao, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim thirdCounter As Integer = CInt(CallByName(CallByName(CallByName(objRequisicao, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim summedCounter As Integer = QueryValueInt(ip, comunidade, versaoSNMP, ResourceStrings.GetString(82397211)) + QueryValueInt(ip, comunidade, versaoSNMP, ResourceStrings.GetString(82397679))
            ' extraCounter is a separate request made after the batched read, so it costs one more
            ' round trip to the device.
            Dim extraCounter As Integer = QueryValueInt(ip, comunidade, versaoSNMP, ResourceStrings.GetString(82397270))
            version = ResourceStrings.GetString(82391832)

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + packTime + ResourceStrings.GetString(82438990) + destination + ResourceStrings.GetString(82436922) + CStr(totalPages))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + packTime + ResourceStrings.GetString(82438990) + destination + ResourceStrings.GetString(82437538) + CStr(secondCounter))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + packTime + ResourceStrings.GetString(82438990) + destination + ResourceStrings.GetString(82437526) + CStr(thirdCounter))
            ' The extra counter's line sits between the third-counter line and the summed-counter
            ' line, which fixes its place in the output.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + packTime + ResourceStrings.GetString(82438990) + destination + ResourceStrings.GetString(82437499) + CStr(extraCounter))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + packTime + ResourceStrings.GetString(82438990) + destination + ResourceStrings.GetString(82396728) + CStr(summedCounter))

            QueryPrinterStatus(ip, comunidade, versaoSNMP)

            Try
                WriteXMLData(ip, comunidade, versaoSNMP, version, security, destination, packTime)
                SaveInventoryReport(_deviceName, _
                        _deviceSerial, _
                        packTime, _
                        version, _
                        security, _
                        destination, _
                        managedCartridge, _
                        managedPages, _
                        Status, _
                        avaiPapper, _
                        markerLifeCount, _
                        ip, _
                        printerVersion, _
                        printerName, _
                        printerModel)
            Catch ex As Exception
                '-------------------
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Alertas = GetDeviceAlerts(ip, comunidade, versaoSNMP)

            Eventos = _deviceEvents.GetDeviceAlerts(ip, comunidade, versaoSNMP, destination, _deviceName, _deviceSerial, totalPages)

        Catch ex As SnmpSharpNet.SnmpException
            '-----------------------
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82395235))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' Fetches each value with its own query instead of a batch, so there are no positions to keep
    ''' in step. One Catch for any Exception wraps the whole body, so a failure in any query skips
    ''' everything after it, including persistence and alerts.
    ''' </summary>
    Private Sub PollDeviceFromText(ByVal ip As String, ByVal comunidade As String, ByVal versaoSNMP As String, ByVal updateDBDevices As Boolean)

        Try
            Dim destination, Status As String
            ' packTime is taken before the queries start, so it marks the beginning of the polling
            ' sequence rather than its end.
            Dim packTime As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim Status1, version, security As String
            Dim totalPages As Integer
            ' printerName is read from a different resource key than in the two batch routines.
            Dim printerName As String = ResourceStrings.GetString(82443000)
            Dim printerModel As String = ResourceStrings.GetString(82437233)

            version = ResourceStrings.GetString(82391832)
            ' The keys for security, destination, printerVersion, avaiPapper, markerLifeCount and
            ' totalPages match those at the same roles in the batch lists above. managedCartridge,
            ' managedPages and the status query use other keys.
            security = QueryValueText(ip, comunidade, versaoSNMP, ResourceStrings.GetString(82386066))
            destination = QueryValueText(ip, comunidade, versaoSNMP, ResourceStrings.GetString(82390088))
            Dim managedCartridge As String = QueryValueText(ip, comunidade, versaoSNMP, ResourceStrings.GetString(82396717))
            Dim printerVersion As String = QueryValueText(ip, comunidade, versaoSNMP, ResourceStrings.GetString(82439233))
            Dim managedPages As String = QueryValueText(ip, comunidade, versaoSNMP, ResourceStrings.GetString(82442456))
            Dim avaiPapper As String = QueryValueText(ip, comunidade, versaoSNMP, ResourceStrings.GetString(82436163))
            Dim markerLifeCount As String = QueryValueText(ip, comunidade, versaoSNMP, ResourceStrings.GetString(82436187))

            Status = String.Empty
            ' The same five-way mapping applies here, fed by a single text query. An unmatched
            ' answer leaves Status empty.
            Status1 = QueryValueText(ip, comunidade, versaoSNMP, ResourceStrings.GetString(82442432))
            Select Case Status1
                Case ResourceStrings.GetString(82437027) : Status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019) : Status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011) : Status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003) : Status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995) : Status = ResourceStrings.GetString(82436943)
            End Select

            ' QueryValueInt already returns Integer, so no CInt parsing happens here.
            totalPages = QueryValueInt(ip, comunidade, versaoSNMP, ResourceStrings.GetString(82439498))
            Dim counterA As Integer = QueryValueInt(ip, comunidade, versaoSNMP, ResourceStrings.GetString(82392781))
            Dim counterB As Integer = QueryValueInt(ip, comunidade, versaoSNMP, ResourceStrings.GetString(82392361))
            ' Here the clear happens after the queries. A query failure therefore leaves the
            ' previous device's lines in _reportLines.
            _reportLines.Clear()

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + packTime + ResourceStrings.GetString(82438990) + destination + ResourceStrings.GetString(82436922) + CStr(totalPages))
            ' counterB is written before counterA, so the output order differs from the order in
            ' which they were queried.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + packTime + ResourceStrings.GetString(82438990) + destination + ResourceStrings.GetString(82443894) + CStr(counterB))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + packTime + ResourceStrings.GetString(82438990) + destination + ResourceStrings.GetString(82443870) + CStr(counterA))

            ' Unlike the batch routines, alerts are gathered before persistence, so Alertas and
            ' Eventos are already set if WriteXMLData or SaveInventoryReport then throws.
            Alertas = GetDeviceAlerts(ip, comunidade, versaoSNMP)

            Eventos = _deviceEvents.GetDeviceAlerts(ip, comunidade, versaoSNMP, destination, _deviceName, _deviceSerial, totalPages)

            ' There is no inner Try here, so a persistence failure goes straight to the outer
            ' handler.
            WriteXMLData(ip, comunidade, versaoSNMP, version, security, destination, packTime)
            SaveInventoryReport(_deviceName, _
                    _deviceSerial, _
                    packTime, _
                    version, _
                    security, _
                    destination, _
                    managedCartridge, _
                    managedPages, _
                    Status, _
                    avaiPapper, _
                    markerLifeCount, _
                    ip, _
                    printerVersion, _
                    printerName, _
                    printerModel)
        Catch ex As Exception
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' This handler logs ip and ex.Message between the separators, without the extra
            ' timestamped message line the other handlers add.
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub
End Class
