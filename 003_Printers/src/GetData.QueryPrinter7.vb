' Polls one printer over SNMP with a single Get request and turns the answers into report lines,
' per-color detail lines, supply-level saves, alert and event lookups, and an XML and inventory
' record. QueryPrinter7 works on the shared _reportLines and _detailLines lists, clearing them
' first so they hold only this poll's output. strStatus picks the SNMP version and ComponentSN
' supplies the community. strHostIp is used for the request, the web counter lookup, the alert
' queries and the error log. The later sections each sit in their own Try block, so a failure in
' one is logged or dropped and the sections after it still run.
Imports SnmpSharpNet

Partial Public Class GetData
#Region "Private Variables"
#End Region
#Region "Manual"
    Private Sub QueryPrinter7(ByVal strHostIp As String, ByVal ComponentSN As String, ByVal strStatus As String, ByVal blnIsPoll As Boolean)
        ' The outer handler catches only SnmpSharpNet.SnmpException. Any other exception thrown
        ' outside the inner Try blocks, such as a CInt failure on the counters, leaves the method
        ' to its caller.
        Try
            ' AgentParameters takes this OctetString as the SNMP community, so ComponentSN has to
            ' match the community configured on the printer for the agent to answer.
            Dim input As New OctetString(ComponentSN)
            Dim param As New AgentParameters(input)
            Dim response As Object
            ' v2 and v1 are fixed resource texts, used only as the last two arguments of
            ' SaveInventoryReport.
            Dim v2 As String = ResourceStrings.GetString(82443000)
            Dim v1 As String = ResourceStrings.GetString(82437233)
            ' Taken once so every report and detail line of this poll carries the same time. Error
            ' log entries take a fresh Date.Now. DateFormat1 is used only for SaveSupplyLevel.
            Dim NowDate As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim DateFormat1 As String

            DateFormat1 = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' Both lists are cleared before the request. A poll that fails at the SNMP step
            ' therefore leaves them empty rather than holding lines from an earlier device.
            _reportLines.Clear()
            _detailLines.Clear()
            ' Uppercasing and trimming means a value that differs only in case or surrounding
            ' spaces picks the same branch. When none of the three cases matches, param.Version
            ' keeps the value AgentParameters set when it was built.
            Dim StatusTitle = strStatus.ToUpper.Trim

            Select Case StatusTitle

                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet()
            End Select

            Dim Target As New IpAddress(strHostIp)
            ' By the SnmpSharpNet UdpTarget constructor, this uses the standard SNMP port 161, a
            ' 2000 ms timeout and one retry.
            Dim classTarget As New UdpTarget(CType(Target, System.Net.IPAddress), 161, 2000, 1)
            ' All the OIDs go into one Get PDU. Their values are read back by positions 0 through
            ' 18, one per Add call in this order, so inserting or reordering an Add shifts every
            ' later position.
            Dim sendPdu As New Pdu(PduType.Get)

            sendPdu.VbList.Add(ResourceStrings.GetString(82386066))
            sendPdu.VbList.Add(ResourceStrings.GetString(82439233))
            sendPdu.VbList.Add(ResourceStrings.GetString(82439209))
            sendPdu.VbList.Add(ResourceStrings.GetString(82436139))
            sendPdu.VbList.Add(ResourceStrings.GetString(82331539))
            sendPdu.VbList.Add(ResourceStrings.GetString(82337553))
            sendPdu.VbList.Add(ResourceStrings.GetString(82397990))
            sendPdu.VbList.Add(ResourceStrings.GetString(82398015))
            sendPdu.VbList.Add(ResourceStrings.GetString(82439498))
            sendPdu.VbList.Add(ResourceStrings.GetString(82331421))
            sendPdu.VbList.Add(ResourceStrings.GetString(82335991))
            sendPdu.VbList.Add(ResourceStrings.GetString(82442369))
            sendPdu.VbList.Add(ResourceStrings.GetString(82442309))
            sendPdu.VbList.Add(ResourceStrings.GetString(82442279))
            sendPdu.VbList.Add(ResourceStrings.GetString(82442715))
            sendPdu.VbList.Add(ResourceStrings.GetString(82437954))
            sendPdu.VbList.Add(ResourceStrings.GetString(82437894))
            sendPdu.VbList.Add(ResourceStrings.GetString(82442932))
            sendPdu.VbList.Add(ResourceStrings.GetString(82442856))

            Try
                ' Request replaces whatever packet the version switch created with the agent's
                ' reply. The Finally closes the target whether Request returns or throws, and a
                ' timeout or SNMP error goes straight to the outer handler, skipping everything
                ' below.
                response = classTarget.Request(sendPdu, param)
            Finally
                classTarget.Close()
            End Try

            Dim DeviceDescription As String
            Dim ComponentType As String
            Dim ComponentOID As String
            Dim UserContact As String
            Dim StatusValue As String
            Dim StatusText As String
            Dim StrHrStatus As String

            ' Each chain makes three late-bound calls on response, with member names taken from
            ' ResourceStrings, passes the position to the middle call and converts the result with
            ' ToString. Position 0 feeds DeviceDescription. Because CallByName binds at run time,
            ' a wrong member name fails only when the poll runs.
            DeviceDescription = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' ComponentType is a fixed resource text rather than a device value. It goes to
            ' SaveSupplyLevel, WriteXMLData and SaveInventoryReport.
            ComponentType = ResourceStrings.GetString(82433320)
            ComponentOID = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            UserContact = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' StatusText stays empty when StatusValue matches none of the five cases below, and
            ' that empty value is what SaveInventoryReport then receives.
            StatusText = String.Empty
            StatusValue = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' The raw text from position 3 is compared exactly, so a value with extra spaces or a
            ' different format falls through to the empty default.
            Select Case StatusValue
                Case ResourceStrings.GetString(82437027)
                    StatusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    StatusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    StatusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    StatusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    StatusText = ResourceStrings.GetString(82436943)
            End Select

            ' StrHrStatus from position 4 appears in every report and detail line. It is also
            ' passed to the event, supply, XML and inventory calls.
            StrHrStatus = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim ExtraInfo As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Every occurrence of a resource text is stripped before HexToString decodes the
            ' value. Positions 6 and 7 feed only SaveInventoryReport.
            Dim DecodedInfo1 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim DecodedInfo2 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Positions 8, 9 and 10 give TotalCount, MonoCount and ColorCount. CInt throws on a
            ' non-numeric or too-large answer, and that exception is not an SnmpException, so the
            ' method exits before any report line is written.
            Dim TotalCount As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim MonoCount As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim ColorCount As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            ' Each report line joins device name, serial, the shared timestamp and status with one
            ' separator text, then a label text and a counter. The three lines here carry
            ' TotalCount, MonoCount and ColorCount.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & NowDate & ResourceStrings.GetString(82438990) & StrHrStatus & ResourceStrings.GetString(82436922) & TotalCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & NowDate & ResourceStrings.GetString(82438990) & StrHrStatus & ResourceStrings.GetString(82443894) & MonoCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & NowDate & ResourceStrings.GetString(82438990) & StrHrStatus & ResourceStrings.GetString(82443870) & ColorCount)

            ' The eight values are summed, and the sum is then subtracted from TotalCount. For
            ' example, TotalCount 1000 with values adding to 40 gives an alert line of 40 and a
            ' difference line of 960. If any query or conversion fails, both lines are skipped and
            ' nothing is logged.
            Try
                Dim DeviceRelatedAlerts As Integer = CInt(QueryValueText(strHostIp, ComponentSN, strStatus, ResourceStrings.GetString(82336409)))
                DeviceRelatedAlerts += CInt(QueryValueText(strHostIp, ComponentSN, strStatus, ResourceStrings.GetString(82336368)))
                DeviceRelatedAlerts += CInt(QueryValueText(strHostIp, ComponentSN, strStatus, ResourceStrings.GetString(82336331)))
                DeviceRelatedAlerts += CInt(QueryValueText(strHostIp, ComponentSN, strStatus, ResourceStrings.GetString(82336290)))
                DeviceRelatedAlerts += CInt(QueryValueText(strHostIp, ComponentSN, strStatus, ResourceStrings.GetString(82336765)))
                DeviceRelatedAlerts += CInt(QueryValueText(strHostIp, ComponentSN, strStatus, ResourceStrings.GetString(82336724)))
                DeviceRelatedAlerts += CInt(QueryValueText(strHostIp, ComponentSN, strStatus, ResourceStrings.GetString(82336687)))
                DeviceRelatedAlerts += CInt(QueryValueText(strHostIp, ComponentSN, strStatus, ResourceStrings.GetString(82336646)))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & NowDate & ResourceStrings.GetString(82438990) & StrHrStatus & ResourceStrings.GetString(82390617) & DeviceRelatedAlerts)
                ' The difference is not clamped, so a sum above TotalCount produces a negative
                ' value in the report line.
                Dim CountDifference As Integer = TotalCount - DeviceRelatedAlerts
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & NowDate & ResourceStrings.GetString(82438990) & StrHrStatus & ResourceStrings.GetString(82390642) & CountDifference)
            Catch

            End Try

            Try

                ' The web reply is turned into text and split on carriage returns. The address is
                ' built from a resource prefix, the host address and a resource suffix.
                Dim arrList3() As String = Web_Request(ResourceStrings.GetString(82389888) & strHostIp & ResourceStrings.GetString(82335791), ResourceStrings.GetString(82336252)).ToString().Split(vbCr)
                Dim j As Integer = 0
                ' Every piece is traced with its index j, which equals its array position, so the
                ' trace shows exactly which pieces feed positions 5 and 6 below.
                For Each a In arrList3

                    _logger.TraceLog(ResourceStrings.GetString(82334091), ResourceStrings.GetString(82337744) & j & ResourceStrings.GetString(82337743) & a)
                    j += 1
                Next
                ' Adds the sixth and seventh pieces; for example, "120" and "30" give 150. A reply
                ' with fewer than seven pieces, or a non-numeric piece, throws, and the line is
                ' skipped without logging.
                Dim Count As Integer = CInt(arrList3(5)) + CInt(arrList3(6))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & NowDate & ResourceStrings.GetString(82438990) & StrHrStatus & ResourceStrings.GetString(82437485) & Count)
            Catch

            End Try

            Dim PaperId As String
            Dim paperComment As String
            Dim inkType As String
            Dim inkTypeComment As String
            Dim inkColorNumber As Integer
            Dim inkColor As String

            Try
                'PaperID and Ink Type Code. 23/08/2008
                PaperId = String.Empty
                ' paperComment and inkType come from _dh and stay the same for all four colors.
                ' Only PaperId, inkColorNumber and inkColor change from one color block to the
                ' next.
                paperComment = CStr(_dh.Spl_Serial_Doc)
                inkTypeComment = String.Empty
                inkType = _dh.Ink_Cartridge
                inkColorNumber = 0
                inkColor = String.Empty

                'INKBLack************************************
                PaperId = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                inkColorNumber = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                inkColor = _dh.Color_Black
                inkTypeComment = String.Empty

                ' Detail fields in order: name, serial, date, status, total count, paper id, paper
                ' comment, ink type comment, ink type, level, color. Every color writes TotalCount
                ' here, while SaveSupplyLevel gets ColorCount for cyan, magenta and yellow.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & NowDate & ResourceStrings.GetString(82438990) & StrHrStatus & ResourceStrings.GetString(82438990) & TotalCount & ResourceStrings.GetString(82438990) & PaperId & ResourceStrings.GetString(82438990) & paperComment & ResourceStrings.GetString(82438990) & inkTypeComment & ResourceStrings.GetString(82438990) & inkType & ResourceStrings.GetString(82438990) & inkColorNumber & ResourceStrings.GetString(82438990) & inkColor)

                ' SaveSupplyLevel gets DateFormat1 rather than NowDate. It gets the _dh color
                ' directly instead of inkColor, though both hold the same value here.
                SaveSupplyLevel(_deviceName, _deviceSerial, DateFormat1, DeviceDescription, ComponentType, StrHrStatus, _dh.Ink_Cartridge, _dh.Color_Black, PaperId, TotalCount, paperComment, inkColorNumber)

                'INKBLUE************************************
                PaperId = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                ' If the cyan level fails CInt, the magenta and yellow blocks are skipped too. The
                ' black detail line and save already done stay in place.
                inkColorNumber = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                inkColor = _dh.Color_Cyan
                inkTypeComment = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & NowDate & ResourceStrings.GetString(82438990) & StrHrStatus & ResourceStrings.GetString(82438990) & TotalCount & ResourceStrings.GetString(82438990) & PaperId & ResourceStrings.GetString(82438990) & paperComment & ResourceStrings.GetString(82438990) & inkTypeComment & ResourceStrings.GetString(82438990) & inkType & ResourceStrings.GetString(82438990) & inkColorNumber & ResourceStrings.GetString(82438990) & inkColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, DateFormat1, DeviceDescription, ComponentType, StrHrStatus, _dh.Ink_Cartridge, _dh.Color_Cyan, PaperId, ColorCount, paperComment, inkColorNumber)

                'INKMajenta************************************
                PaperId = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                inkColorNumber = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                inkColor = _dh.Color_Magenta
                inkTypeComment = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & NowDate & ResourceStrings.GetString(82438990) & StrHrStatus & ResourceStrings.GetString(82438990) & TotalCount & ResourceStrings.GetString(82438990) & PaperId & ResourceStrings.GetString(82438990) & paperComment & ResourceStrings.GetString(82438990) & inkTypeComment & ResourceStrings.GetString(82438990) & inkType & ResourceStrings.GetString(82438990) & inkColorNumber & ResourceStrings.GetString(82438990) & inkColor)


                ' Magenta is saved with ColorCount like cyan. The next block reads the last two
                ' OIDs in the PDU.
                SaveSupplyLevel(_deviceName, _deviceSerial, DateFormat1, DeviceDescription, ComponentType, StrHrStatus, _dh.Ink_Cartridge, _dh.Color_Magenta, PaperId, ColorCount, paperComment, inkColorNumber)
                'INKYELLOW************************************
                PaperId = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                inkColorNumber = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                inkColor = _dh.Color_Yellow
                inkTypeComment = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & NowDate & ResourceStrings.GetString(82438990) & StrHrStatus & ResourceStrings.GetString(82438990) & TotalCount & ResourceStrings.GetString(82438990) & PaperId & ResourceStrings.GetString(82438990) & paperComment & ResourceStrings.GetString(82438990) & inkTypeComment & ResourceStrings.GetString(82438990) & inkType & ResourceStrings.GetString(82438990) & inkColorNumber & ResourceStrings.GetString(82438990) & inkColor)
                ' Yellow is the last of the four saves. Any exception in the color blocks lands in
                ' the handler below, which logs it and lets the alert and event lookups still run.
                SaveSupplyLevel(_deviceName, _deviceSerial, DateFormat1, DeviceDescription, ComponentType, StrHrStatus, _dh.Ink_Cartridge, _dh.Color_Yellow, PaperId, ColorCount, paperComment, inkColorNumber)


            Catch e As Exception
                ' The block opens and closes with the same framing text. The three lines between
                ' carry a fresh timestamp each, with the section heading, the host and the
                ' exception message, and GravaLogError is called once the entries are in
                ' _errorLog.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & strHostIp)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & e.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alerts and events are fetched even when the supply section failed. The event call
            ' also receives StrHrStatus and TotalCount from this poll, which exist only because
            ' the counter parsing above succeeded.
            Alertas = GetDeviceAlerts(strHostIp, ComponentSN, strStatus)

            'Eventos
            Eventos = _deviceEvents.GetDeviceAlerts(strHostIp, ComponentSN, strStatus, StrHrStatus, _deviceName, _deviceSerial, TotalCount)

            Try
                ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped for this poll.
                WriteXMLData(strHostIp, ComponentSN, strStatus, ComponentType, DeviceDescription, StrHrStatus, NowDate)
                ' SaveInventoryReport receives the value from position 1 as ComponentOID and the
                ' value from position 2 as UserContact, along with the decoded texts, StatusText,
                ' ExtraInfo and the host.
                SaveInventoryReport(_deviceName, _deviceSerial, NowDate, ComponentType, DeviceDescription, StrHrStatus, ExtraInfo, UserContact, StatusText, DecodedInfo1, DecodedInfo2, strHostIp, ComponentOID, v2, v1)
            Catch ex As Exception
                ' The framing matches the supply error block, but the heading text differs, so the
                ' log shows which section failed.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & strHostIp)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch e As SnmpSharpNet.SnmpException
            ' The heading here differs from the two inner blocks, which marks the SNMP step as the
            ' point of failure.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & strHostIp)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & e.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

#End Region
End Class
