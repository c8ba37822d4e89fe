' Polls one printer over SNMP and turns the answers into page-counter report lines, supply
' readings, alert lists and a saved inventory record. PollPrinterSnmp4 sends a single GET carrying
' eight OIDs, then issues many smaller queries through QueryValueInt and QueryTonerLevels.
' ReadStoredPrinterData reaches a similar result with one QueryValueText call per value and a
' shorter set of counters and supplies. Both methods first clear the shared _reportLines and
' _detailLines buffers, then fill them, write XML and save the inventory record. SNMP failures go
' to _errorLog or the trace log, depending on the method.
Imports SnmpSharpNet
Imports TorneRo.Resources.Library

Partial Public Class GetData


    ''' <summary>
    ''' Reads the identity, status and counters of the printer at sPrinterIP, using scontrol as the
    ''' community string and sVersion to pick v1, v2 or v3. It appends eight counter lines to
    ''' _reportLines, queries seventeen supply slots, refreshes Alertas and Eventos, then writes XML
    ''' and the inventory record. Any SnmpException raised in the body is logged and not rethrown.
    ''' </summary>
    Private Sub PollPrinterSnmp4(ByVal sPrinterIP As String, ByVal scontrol As String, ByVal sVersion As String, ByVal bUpdToFCL As Boolean)
        _logger.TraceLog(sPrinterIP, ResourceStrings.GetString(82443804))

        Try
            Dim deviceModel As String
            Dim totalPages As Integer
            Dim deviceType As String
            Dim deviceDescription As String
            Dim monoPages As Integer
            Dim fileDate As String
            Dim response As Object
            Dim readDate As String
            Dim pdu As SnmpSharpNet.Pdu
            Dim stateResult As String
            Dim statusValue As String
            Dim aparamsTming As SnmpSharpNet.AgentParameters
            Dim scanPages As Integer
            Dim faxPages As Integer
            Dim colorPages As Integer
            Dim _version As String
            Dim scanFaxTotal As Integer
            Dim copyPages As Integer
            Dim duplexPages As Integer

            ' The community is wrapped as an OctetString so AgentParameters can carry it in each
            ' request sent through aparamsTming.
            Dim paramsTming As SnmpSharpNet.OctetString = New SnmpSharpNet.OctetString(scontrol)
            aparamsTming = New SnmpSharpNet.AgentParameters(paramsTming)

            Dim fieldExtra1 As String = ResourceStrings.GetString(82443000)
            Dim fieldExtra2 As String = ResourceStrings.GetString(82437233)

            ' Two timestamps are taken from the same clock reading pattern. readDate goes into
            ' every report line, the XML and the inventory record. fileDate is only passed on to
            ' the supply queries.
            readDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            fileDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' These buffers are shared class state, so clearing them here keeps lines from an
            ' earlier device out of this device's output.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version text is upper-cased and trimmed before it is compared, so " v2 " and
            ' "V2" select the same branch if the resource value is upper case.
            _version = sVersion.ToUpper.Trim

            Select Case _version

                Case ResourceStrings.GetString(82414588)
                    aparamsTming.Version = SnmpVersion.Ver1
                    ' The packet object created in each branch is replaced by the result of
                    ' target.Request below, so only the Version set on aparamsTming has a lasting
                    ' effect.
                    response = New SnmpV1Packet()

                Case ResourceStrings.GetString(82414568)
                    aparamsTming.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet()

                Case ResourceStrings.GetString(82414564)
                    aparamsTming.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet()
            End Select

            Dim ipagent As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(sPrinterIP)

            ' UdpTarget sends to port 161 and waits 2000 ms per attempt, with 1 retry.
            Dim target As SnmpSharpNet.UdpTarget = New SnmpSharpNet.UdpTarget(ipagent, 161, 2000, 1)

            ' The variable bindings come back in the order they are added, and the code below
            ' reads them by position. The mapping is 0 description, 1 model, 2 sysName, 3 printer
            ' serial, 4 status, 5 total pages, and 6 and 7 the two hex-encoded fields. Adding or
            ' reordering an OID shifts every index below.
            pdu = New SnmpSharpNet.Pdu(PduType.Get)

            pdu.VbList.Add(ResourceStrings.GetString(82401073))
            pdu.VbList.Add(ResourceStrings.GetString(82392063))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82408234))
            pdu.VbList.Add(ResourceStrings.GetString(82436187))
            pdu.VbList.Add(ResourceStrings.GetString(82436163))

            ' Finally closes the UDP socket even when Request throws, and the SnmpException still
            ' propagates to the outer handler.
            Try
                response = target.Request(pdu, aparamsTming)
            Finally
                target.Close()
            End Try

            deviceType = ResourceStrings.GetString(82408263)
            ' response is declared As Object, so .Pdu and .VbList are resolved by late binding at
            ' run time.
            deviceDescription = response.Pdu.VbList(0).Value.ToString
            Dim supplyAlert As String = String.Empty
            ' printerSerial is the serial reported by the device. The report lines instead use the
            ' _deviceSerial field, and both are passed to SaveInventoryReport.
            Dim printerSerial As String = response.Pdu.VbList(3).Value.ToString
            Dim sysName As String = response.Pdu.VbList(2).Value.ToString
            deviceModel = response.Pdu.VbList(1).Value.ToString
            ' CInt throws InvalidCastException if the counter text is not numeric. The outer
            ' handler only catches SnmpException, so that exception leaves this method.
            totalPages = CInt(response.Pdu.VbList(5).Value.ToString)

            ' Index 6 feeds ConvTrueGhostScript and index 7 feeds ConvTrueGhost.
            ' ReadStoredPrinterData reads the same two keys into the same names. Keep them paired,
            ' because SaveInventoryReport receives them in the order Ghost, then Script.
            Dim ConvTrueGhostScript As String = HexToString(response.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' The same three substrings are stripped from both values before HexToString decodes
            ' them.
            Dim ConvTrueGhost As String = HexToString(response.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(sPrinterIP, ResourceStrings.GetString(82443786))

            stateResult = String.Empty
            ' The status binding is matched against five known values. Any other value leaves
            ' stateResult empty, and that empty string is what SaveInventoryReport receives.
            statusValue = response.Pdu.VbList(4).Value.ToString

            Select Case statusValue
                Case ResourceStrings.GetString(82437027)
                    stateResult = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    stateResult = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    stateResult = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    stateResult = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    stateResult = ResourceStrings.GetString(82436943)
            End Select

            ' Every report line has the same shape: device name, serial, read date and model
            ' joined by one separator, then a counter label and its value. Only the label key and
            ' value change between lines.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82436922) & totalPages)

            scanFaxTotal = 0
            scanPages = 0
            faxPages = 0
            monoPages = 0
            colorPages = 0
            copyPages = 0
            duplexPages = 0

            ' Each QueryValueInt call is a separate SNMP request. Mono is derived rather than
            ' read. For example, if total is 1000 and the two color counters are 300 and 50,
            ' colorPages is 350 and monoPages is 650. monoPages goes negative if the color
            ' counters exceed the total.
            colorPages = QueryValueInt(sPrinterIP, scontrol, sVersion, ResourceStrings.GetString(82408471)) + QueryValueInt(sPrinterIP, scontrol, sVersion, ResourceStrings.GetString(82409131))
            monoPages = totalPages - colorPages
            ' Scan pages are the sum of six counters and fax pages the sum of two. scanFaxTotal
            ' adds both, so fax 20 and scan 80 give 100.
            scanPages = QueryValueInt(sPrinterIP, scontrol, sVersion, ResourceStrings.GetString(82409081)) + QueryValueInt(sPrinterIP, scontrol, sVersion, ResourceStrings.GetString(82408883)) + QueryValueInt(sPrinterIP, scontrol, sVersion, ResourceStrings.GetString(82409047)) + QueryValueInt(sPrinterIP, scontrol, sVersion, ResourceStrings.GetString(82408997)) + QueryValueInt(sPrinterIP, scontrol, sVersion, ResourceStrings.GetString(82409459)) + QueryValueInt(sPrinterIP, scontrol, sVersion, ResourceStrings.GetString(82409409))
            faxPages = QueryValueInt(sPrinterIP, scontrol, sVersion, ResourceStrings.GetString(82409375)) + QueryValueInt(sPrinterIP, scontrol, sVersion, ResourceStrings.GetString(82408933))
            scanFaxTotal = faxPages + scanPages
            copyPages = QueryValueInt(sPrinterIP, scontrol, sVersion, ResourceStrings.GetString(82409325))
            duplexPages = QueryValueInt(sPrinterIP, scontrol, sVersion, ResourceStrings.GetString(82409273))

            ' Seven more lines follow the total line, so _reportLines holds eight lines per
            ' successful poll.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82443894) & colorPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82443870) & monoPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82380239) & scanFaxTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82380222) & faxPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82380196) & scanPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82390642) & duplexPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437485) & copyPages)

            _logger.TraceLog(sPrinterIP, ResourceStrings.GetString(82444280))

            ' Each call queries one supply slot using three resource keys, a supply type and a
            ' color. It covers toner, drum and developer in cyan, magenta, yellow and black, then
            ' the single-color items that use Color_Na. The same fileDate, page counts and device
            ' identity go to every call.
            QueryTonerLevels(sPrinterIP, scontrol, sVersion, fileDate, totalPages, monoPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, deviceDescription, deviceType, _deviceSerial, deviceModel)
            QueryTonerLevels(sPrinterIP, scontrol, sVersion, fileDate, totalPages, monoPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, deviceDescription, deviceType, _deviceSerial, deviceModel)
            QueryTonerLevels(sPrinterIP, scontrol, sVersion, fileDate, totalPages, monoPages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, deviceDescription, deviceType, _deviceSerial, deviceModel)
            QueryTonerLevels(sPrinterIP, scontrol, sVersion, fileDate, totalPages, monoPages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, deviceDescription, deviceType, _deviceSerial, deviceModel)
            QueryTonerLevels(sPrinterIP, scontrol, sVersion, fileDate, totalPages, monoPages, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Cyan, deviceDescription, deviceType, _deviceSerial, deviceModel)
            QueryTonerLevels(sPrinterIP, scontrol, sVersion, fileDate, totalPages, monoPages, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, deviceDescription, deviceType, _deviceSerial, deviceModel)
            QueryTonerLevels(sPrinterIP, scontrol, sVersion, fileDate, totalPages, monoPages, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, deviceDescription, deviceType, _deviceSerial, deviceModel)
            QueryTonerLevels(sPrinterIP, scontrol, sVersion, fileDate, totalPages, monoPages, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Drum_Photoconductor, _dh.Color_Black, deviceDescription, deviceType, _deviceSerial, deviceModel)
            QueryTonerLevels(sPrinterIP, scontrol, sVersion, fileDate, totalPages, monoPages, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Developer, _dh.Color_Cyan, deviceDescription, deviceType, _deviceSerial, deviceModel)
            QueryTonerLevels(sPrinterIP, scontrol, sVersion, fileDate, totalPages, monoPages, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Developer, _dh.Color_Magenta, deviceDescription, deviceType, _deviceSerial, deviceModel)
            QueryTonerLevels(sPrinterIP, scontrol, sVersion, fileDate, totalPages, monoPages, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Developer, _dh.Color_Yellow, deviceDescription, deviceType, _deviceSerial, deviceModel)
            QueryTonerLevels(sPrinterIP, scontrol, sVersion, fileDate, totalPages, monoPages, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Developer, _dh.Color_Black, deviceDescription, deviceType, _deviceSerial, deviceModel)
            QueryTonerLevels(sPrinterIP, scontrol, sVersion, fileDate, totalPages, monoPages, ResourceStrings.GetString(82410064), ResourceStrings.GetString(82410037), ResourceStrings.GetString(82410006), _dh.Fuser, _dh.Color_Na, deviceDescription, deviceType, _deviceSerial, deviceModel)
            QueryTonerLevels(sPrinterIP, scontrol, sVersion, fileDate, totalPages, monoPages, ResourceStrings.GetString(82410475), ResourceStrings.GetString(82410444), ResourceStrings.GetString(82410401), _dh.Image_Transfer_Kit, _dh.Color_Na, deviceDescription, deviceType, _deviceSerial, deviceModel)
            QueryTonerLevels(sPrinterIP, scontrol, sVersion, fileDate, totalPages, monoPages, ResourceStrings.GetString(82410370), ResourceStrings.GetString(82410343), ResourceStrings.GetString(82410296), _dh.Transfer_Roller, _dh.Color_Na, deviceDescription, deviceType, _deviceSerial, deviceModel)
            ' CStr converts these two _dh members to the String expected by the supply-type
            ' parameter.
            QueryTonerLevels(sPrinterIP, scontrol, sVersion, fileDate, totalPages, monoPages, ResourceStrings.GetString(82410269), ResourceStrings.GetString(82410750), ResourceStrings.GetString(82410707), CStr(_dh.Konica_Ozone_Filter), _dh.Color_Na, deviceDescription, deviceType, _deviceSerial, deviceModel)
            QueryTonerLevels(sPrinterIP, scontrol, sVersion, fileDate, totalPages, monoPages, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), _dh.Waste_Toner, _dh.Color_Na, deviceDescription, deviceType, _deviceSerial, deviceModel)
            QueryTonerLevels(sPrinterIP, scontrol, sVersion, fileDate, totalPages, monoPages, ResourceStrings.GetString(82410676), ResourceStrings.GetString(82410633), ResourceStrings.GetString(82410602), CStr(_dh.Toner_Filter), _dh.Color_Na, deviceDescription, deviceType, _deviceSerial, deviceModel)

            ' Alertas comes from this class's own alert query. Eventos comes from _deviceEvents,
            ' which also receives the model, name, serial and total page count.
            Alertas = GetDeviceAlerts(sPrinterIP, scontrol, sVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(sPrinterIP, scontrol, sVersion, deviceModel, _deviceName, _deviceSerial, totalPages)

            ' This inner handler catches any failure while writing XML or saving the record. It
            ' logs the device IP and message between banner lines, calls GravaLogError, and the
            ' method then ends normally.
            Try
                WriteXMLData(sPrinterIP, scontrol, sVersion, deviceType, deviceDescription, deviceModel, readDate)
                ' supplyAlert is always String.Empty here.
                SaveInventoryReport(_deviceName, _deviceSerial, readDate, deviceType, deviceDescription, deviceModel, supplyAlert, printerSerial, stateResult, ConvTrueGhost, ConvTrueGhostScript, sPrinterIP, sysName, fieldExtra1, fieldExtra2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & sPrinterIP)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' The log entry repeats the inner handler's layout with a different message key. It
            ' covers SNMP failures from the GET and from any later query that throws
            ' SnmpException.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & sPrinterIP)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try


    End Sub


    ''' <summary>
    ''' Builds a shorter report for the device at DeviceIP. Each value is fetched with its own
    ''' QueryValueText call rather than one multi-OID GET. It produces four counter lines and four
    ''' toner queries, then the same alert, XML and inventory steps as PollPrinterSnmp4.
    ''' </summary>
    Private Sub ReadStoredPrinterData(ByVal DeviceIP As String, ByVal scontrol As String, ByVal sVersion As String)

        Try

            _logger.TraceLog(ResourceStrings.GetString(82435268), ResourceStrings.GetString(82379739))
            ' DeviceHomolog is reset along with the two line buffers, so values from an earlier
            ' device do not carry over.
            DeviceHomolog = String.Empty
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82435268), ResourceStrings.GetString(82379712))

            Dim deviceModel As String
            Dim totalPages As Integer
            Dim deviceType As String = ResourceStrings.GetString(82408263)
            Dim deviceDescription As String = QueryValueText(DeviceIP, scontrol, sVersion, ResourceStrings.GetString(82412659))
            deviceModel = QueryValueText(DeviceIP, scontrol, sVersion, ResourceStrings.GetString(82390088))
            Dim readDate As String
            Dim monoPages As Integer
            Dim statusValue As String
            Dim fileDate As String
            Dim colorPages As Integer
            Dim sysName As String = QueryValueText(DeviceIP, scontrol, sVersion, ResourceStrings.GetString(82439233))
            Dim printerSerial As String = QueryValueText(DeviceIP, scontrol, sVersion, ResourceStrings.GetString(82442456))
            ' The two hex fields are read with the same keys PollPrinterSnmp4 uses at binding
            ' positions 7 and 6. Here only one substring is stripped before HexToString, not
            ' three.
            Dim ConvTrueGhost As String = HexToString(QueryValueText(DeviceIP, scontrol, sVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim ConvTrueGhostScript As String = HexToString(QueryValueText(DeviceIP, scontrol, sVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            QueryValueText(DeviceIP, scontrol, sVersion, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim supplyAlert As String = String.Empty

            readDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            fileDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            Dim fieldExtra1 As String = ResourceStrings.GetString(82443000)
            Dim fieldExtra2 As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82435268), ResourceStrings.GetString(82379703))

            totalPages = 0
            ' Each CInt throws InvalidCastException on non-numeric text. That exception is not an
            ' SnmpException, so it is not caught here.
            Dim duplexPages As Integer = CInt(QueryValueText(DeviceIP, scontrol, sVersion, ResourceStrings.GetString(82409273)))
            monoPages = CInt(QueryValueText(DeviceIP, scontrol, sVersion, ResourceStrings.GetString(82408552)))
            colorPages = CInt(QueryValueText(DeviceIP, scontrol, sVersion, ResourceStrings.GetString(82409131)))
            ' This reverses the derivation in PollPrinterSnmp4, where the total is read and mono
            ' is computed. Here mono 800 and color 200 give a total of 1000. totalPages is then
            ' used in the report line, the supply queries and the event query.
            totalPages = monoPages + colorPages

            ' Only total, color, mono and duplex lines are written. The scan, fax and copy lines
            ' of PollPrinterSnmp4 have no counterpart here.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82436922) & totalPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82443894) & colorPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82443870) & monoPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82390642) & duplexPages)

            _logger.TraceLog(ResourceStrings.GetString(82435268), ResourceStrings.GetString(82379679))

            ' statusValue is queried, but stateResult is not computed in this method.
            ' SaveInventoryReport receives String.Empty in its place.
            statusValue = QueryValueText(DeviceIP, scontrol, sVersion, ResourceStrings.GetString(82442432))

            Select Case statusValue
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82435268), ResourceStrings.GetString(82379655))

            ' QueryCountedSupply is called once per toner color only. Drum, developer and the
            ' single-color items are not queried in this method.
            QueryCountedSupply(DeviceIP, scontrol, sVersion, fileDate, totalPages, monoPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82443236), _dh.Toner, _dh.Color_Cyan, deviceDescription, deviceType, _deviceSerial, deviceModel)
            QueryCountedSupply(DeviceIP, scontrol, sVersion, fileDate, totalPages, monoPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82443088), _dh.Toner, _dh.Color_Magenta, deviceDescription, deviceType, _deviceSerial, deviceModel)
            QueryCountedSupply(DeviceIP, scontrol, sVersion, fileDate, totalPages, monoPages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82443468), _dh.Toner, _dh.Color_Yellow, deviceDescription, deviceType, _deviceSerial, deviceModel)
            QueryCountedSupply(DeviceIP, scontrol, sVersion, fileDate, totalPages, monoPages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82443320), _dh.Toner, _dh.Color_Black, deviceDescription, deviceType, _deviceSerial, deviceModel)

            ' Alertas and Eventos are refreshed the same way as in PollPrinterSnmp4, using the
            ' total derived above.
            Alertas = GetDeviceAlerts(DeviceIP, scontrol, sVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(DeviceIP, scontrol, sVersion, deviceModel, _deviceName, _deviceSerial, totalPages)

            Try
                WriteXMLData(DeviceIP, scontrol, sVersion, deviceType, deviceDescription, deviceModel, readDate)
                ' Commas in the two decoded fields and in sysName are replaced with '#' before
                ' saving, so those values reach the record without commas. PollPrinterSnmp4 passes
                ' the same values unchanged.
                SaveInventoryReport(_deviceName, _deviceSerial, readDate, deviceType, deviceDescription, deviceModel, supplyAlert, printerSerial, String.Empty, ConvTrueGhost.Replace(","c, "#"c), ConvTrueGhostScript.Replace(","c, "#"c), DeviceIP, sysName.Replace(","c, "#"c), fieldExtra1, fieldExtra2)
            Catch ex As Exception
                ' Unlike PollPrinterSnmp4, this error entry does not include the device IP, only
                ' the message between banner lines.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' An SnmpException here is only traced. It is not added to _errorLog, and
            ' GravaLogError is not called.
            _logger.TraceLog(ResourceStrings.GetString(82430350), ResourceStrings.GetString(82379631) & ex.Message)
        End Try


    End Sub


End Class
