' Polls one printer over SNMP and turns its answers into report rows, supply-level rows and saved
' records. A single batched Get request fetches nineteen values, which are then read back by their
' position in the response list. Extra single-value queries supply the eight color counters and
' the waste-ink level. The results go into the shared _reportLines and _detailLines collections,
' to SaveSupplyLevel, to Alertas and Eventos, and finally to WriteXMLData and SaveInventoryReport.
' Failures are written to _errorLog as framed blocks and then passed to GravaLogError.
Option Strict Off
Option Explicit On

Imports SnmpSharpNet

Partial Public Class GetData
#Region "Printers"

    ''' <summary>
    ''' The includeDetails argument is not read anywhere in this body. All output goes to class
    ''' fields and to the save and write calls, not to a return value.
    ''' </summary>
    Private Sub QueryPrinterStatus8(ByVal hostAddress As String, ByVal community As String, ByVal versionText As String, ByVal includeDetails As Boolean)
        Try
            ' Response is typed Object, so every later read of the reply goes through late-bound
            ' CallByName. With Option Strict Off, the counters declared as Integer take the reply
            ' text through implicit string-to-integer conversion.
            Dim Response As Object, solicitation_Page_Count_Begin As Integer, solicitation_Page_Count_End As Integer
            Dim Pdu_Request As Pdu, Model_Name As String
            Dim Network_Name As String, Unit_SN As String
            Dim Data_Atual As String, marcaprinter As String, versao As String, Data_Atual_tmp As String
            Dim communityString As New OctetString(community)
            Dim agentParams As New AgentParameters(communityString)
            ' Contact and House_Number are fixed resource text and are not read from the device;
            ' they are passed unchanged to SaveInventoryReport.
            Dim Contact As String = ResourceStrings.GetString(82443000), House_Number As String = ResourceStrings.GetString(82437233)
            ' Two timestamps are built from the same moment but in different formats. Data_Atual
            ' goes into the report, detail and error lines; Data_Atual_tmp goes only to
            ' SaveSupplyLevel.
            Data_Atual = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            Data_Atual_tmp = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))
            ' Both collections are emptied first so that rows from an earlier device do not mix
            ' with this one. The rows are only appended from here on.
            _reportLines.Clear()
            _detailLines.Clear()
            ' The version text is trimmed and upper-cased before it is compared, so surrounding
            ' spaces or lower case still match. The packet object created in each branch is
            ' replaced by the return value of target.Request.
            Select Case versionText.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    Response = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    Response = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    Response = New SnmpV3Packet
            End Select
            Dim targetAddress As New IpAddress(hostAddress)
            ' The arguments are the agent address, UDP port 161, a timeout of 2000 milliseconds
            ' and one retry.
            Dim target As New UdpTarget(targetAddress, 161, 2000, 1)
            ' The order of these nineteen Add calls fixes the response indexes used below. The
            ' first entry is read as index 0 (Model_Name), and so on up to index 18 (yellow
            ' level).
            Pdu_Request = New Pdu(PduType.Get)
            Pdu_Request.VbList.Add(ResourceStrings.GetString(82386066))
            Pdu_Request.VbList.Add(ResourceStrings.GetString(82439233))
            Pdu_Request.VbList.Add(ResourceStrings.GetString(82439209))
            Pdu_Request.VbList.Add(ResourceStrings.GetString(82436139))
            Pdu_Request.VbList.Add(ResourceStrings.GetString(82331539))
            Pdu_Request.VbList.Add(ResourceStrings.GetString(82331496))
            Pdu_Request.VbList.Add(ResourceStrings.GetString(82397990))
            Pdu_Request.VbList.Add(ResourceStrings.GetString(82398015))
            Pdu_Request.VbList.Add(ResourceStrings.GetString(82439498))
            Pdu_Request.VbList.Add(ResourceStrings.GetString(82331421))
            Pdu_Request.VbList.Add(ResourceStrings.GetString(82335991))
            Pdu_Request.VbList.Add(ResourceStrings.GetString(82442369))
            Pdu_Request.VbList.Add(ResourceStrings.GetString(82442309))
            Pdu_Request.VbList.Add(ResourceStrings.GetString(82442279))
            Pdu_Request.VbList.Add(ResourceStrings.GetString(82442715))
            Pdu_Request.VbList.Add(ResourceStrings.GetString(82437954))
            Pdu_Request.VbList.Add(ResourceStrings.GetString(82437894))
            Pdu_Request.VbList.Add(ResourceStrings.GetString(82442932))
            Pdu_Request.VbList.Add(ResourceStrings.GetString(82442856))
            Try
                ' Finally closes the UDP target even when Request throws. A timeout or protocol
                ' failure reported as SnmpException then skips everything below and lands in the
                ' outer handler.
                Response = target.Request(Pdu_Request, agentParams)
            Finally
                target.Close()
            End Try
            ' Each CallByName chain reads a property of the reply, indexes into the result by
            ' position, and reads a property of that item as text. Only the index changes between
            ' the reads that follow.
            Model_Name = CallByName(CallByName(CallByName(Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Network_Name is a fixed resource string and is not taken from the reply.
            Network_Name = ResourceStrings.GetString(82433320)
            Dim Printer_Id As String = CallByName(CallByName(CallByName(Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim Network_Printer_IP_Address As String = CallByName(CallByName(CallByName(Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            marcaprinter = String.Empty
            versao = CallByName(CallByName(CallByName(Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' The value at index 3 is compared against five known strings to set marcaprinter. If
            ' none matches, marcaprinter stays empty.
            If versao = ResourceStrings.GetString(82437027) Then
                marcaprinter = ResourceStrings.GetString(82436987)
            ElseIf versao = ResourceStrings.GetString(82437019) Then
                marcaprinter = ResourceStrings.GetString(82436983)
            ElseIf versao = ResourceStrings.GetString(82437011) Then
                marcaprinter = ResourceStrings.GetString(82436965)
            ElseIf versao = ResourceStrings.GetString(82437003) Then
                marcaprinter = ResourceStrings.GetString(82436958)
            ElseIf versao = ResourceStrings.GetString(82436995) Then
                marcaprinter = ResourceStrings.GetString(82436943)
            End If
            Unit_SN = CallByName(CallByName(CallByName(Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim Street_Address_Line1 As String = CallByName(CallByName(CallByName(Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' For indexes 6 and 7, one resource string is removed from the raw text before
            ' HexToString converts it. Index 5 is used as-is.
            Dim Street_Address_Line2 As String = HexToString(CallByName(CallByName(CallByName(Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Street_Address_Line3 As String = HexToString(CallByName(CallByName(CallByName(Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Index 8 goes into solicitation_Page_Count_Begin by implicit conversion. Text that is
            ' not numeric raises a cast error, which the outer SnmpException handler does not
            ' catch, so it propagates to the caller.
            solicitation_Page_Count_Begin = CallByName(CallByName(CallByName(Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' A trace entry follows each of the three counters, so the log shows how far parsing
            ' got before any conversion failure.
            _logger.TraceLog(hostAddress, ResourceStrings.GetString(82387898))
            Dim solicitation_Page_Count_Color As Integer = CallByName(CallByName(CallByName(Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            _logger.TraceLog(hostAddress, ResourceStrings.GetString(82335471))
            solicitation_Page_Count_End = CallByName(CallByName(CallByName(Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            _logger.TraceLog(hostAddress, ResourceStrings.GetString(82335453))
            ' Each report row joins device name, device serial, Data_Atual and Unit_SN with the
            ' shared separator string, then adds a per-counter label and the value. The three rows
            ' hold indexes 8, 9 and 10 in that order.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Atual & ResourceStrings.GetString(82438990) & Unit_SN & ResourceStrings.GetString(82436922) & solicitation_Page_Count_Begin)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Atual & ResourceStrings.GetString(82438990) & Unit_SN & ResourceStrings.GetString(82443894) & solicitation_Page_Count_Color)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Atual & ResourceStrings.GetString(82438990) & Unit_SN & ResourceStrings.GetString(82443870) & solicitation_Page_Count_End)
            ' The empty Catch drops both derived rows on any failure. For example, if the fifth
            ' query fails, neither the color-total row nor the difference row is added, while the
            ' three rows above remain.
            Try
                Dim colorTotal As Integer
                ' Each of these eight calls is a separate request to the device. Its text is
                ' converted with CInt and added to a running total.
                colorTotal = CInt(QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82336409)))
                colorTotal = colorTotal + CInt(QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82336368)))
                colorTotal = colorTotal + CInt(QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82336331)))
                colorTotal = colorTotal + CInt(QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82336290)))
                colorTotal = colorTotal + CInt(QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82336765)))
                colorTotal = colorTotal + CInt(QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82336724)))
                colorTotal = colorTotal + CInt(QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82336687)))
                colorTotal = colorTotal + CInt(QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82336646)))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Atual & ResourceStrings.GetString(82438990) & Unit_SN & ResourceStrings.GetString(82390617) & colorTotal)
                ' The value is the index 8 counter minus the eight-query total; for example, 1000
                ' minus 300 gives 700. A negative result is stored as it is.
                Dim total_cor_preto As Integer = solicitation_Page_Count_Begin - colorTotal
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Atual & ResourceStrings.GetString(82438990) & Unit_SN & ResourceStrings.GetString(82390642) & total_cor_preto)
            Catch
            End Try
            Try
                ' One set of locals is reused for five supply rows. Each row overwrites the
                ' description, level, color and extra values before it is written.
                Dim supplyDesc As String = String.Empty
                ' docSerial and supplyType are read once from _dh and stay the same for every
                ' supply row.
                Dim docSerial As String = CStr(_dh.Spl_Serial_Doc)
                Dim supplyExtra As String = String.Empty
                Dim supplyType As String = _dh.Ink_Cartridge
                Dim supplyLevel As Integer = 0
                Dim supplyColor As String = String.Empty
                ' Each supply takes its description and its level from consecutive indexes: 11 and
                ' 12 for black, 13 and 14 for cyan, 15 and 16 for magenta, 17 and 18 for yellow.
                ' The separator string is removed from the description so that it cannot add extra
                ' fields to the joined row.
                supplyDesc = CallByName(CallByName(CallByName(Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                ' The level text is converted implicitly to Integer. A failure here, or in any
                ' later step of this block, stops the remaining supply rows and goes to the error
                ' block below.
                supplyLevel = CallByName(CallByName(CallByName(Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                supplyColor = _dh.Color_Black
                supplyExtra = String.Empty
                ' Each detail row is written with the same separator and in the same field order.
                ' Every row uses the index 8 counter as its page-count field.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Atual & ResourceStrings.GetString(82438990) & Unit_SN & ResourceStrings.GetString(82438990) & CStr(solicitation_Page_Count_Begin) & ResourceStrings.GetString(82438990) & supplyDesc & ResourceStrings.GetString(82438990) & docSerial & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                ' Black passes the index 8 counter to SaveSupplyLevel, while cyan, magenta and
                ' yellow pass the index 10 counter. The detail rows, by contrast, all use the
                ' index 8 counter.
                SaveSupplyLevel(_deviceName, _deviceSerial, Data_Atual_tmp, Model_Name, Network_Name, Unit_SN, _dh.Ink_Cartridge, _dh.Color_Black, supplyDesc, solicitation_Page_Count_Begin, docSerial, supplyLevel)
                supplyDesc = CallByName(CallByName(CallByName(Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                supplyLevel = CallByName(CallByName(CallByName(Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                supplyColor = _dh.Color_Cyan
                supplyExtra = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Atual & ResourceStrings.GetString(82438990) & Unit_SN & ResourceStrings.GetString(82438990) & CStr(solicitation_Page_Count_Begin) & ResourceStrings.GetString(82438990) & supplyDesc & ResourceStrings.GetString(82438990) & docSerial & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, Data_Atual_tmp, Model_Name, Network_Name, Unit_SN, _dh.Ink_Cartridge, _dh.Color_Cyan, supplyDesc, solicitation_Page_Count_End, docSerial, supplyLevel)
                supplyDesc = CallByName(CallByName(CallByName(Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                supplyLevel = CallByName(CallByName(CallByName(Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                supplyColor = _dh.Color_Magenta
                supplyExtra = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Atual & ResourceStrings.GetString(82438990) & Unit_SN & ResourceStrings.GetString(82438990) & CStr(solicitation_Page_Count_Begin) & ResourceStrings.GetString(82438990) & supplyDesc & ResourceStrings.GetString(82438990) & docSerial & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, Data_Atual_tmp, Model_Name, Network_Name, Unit_SN, _dh.Ink_Cartridge, _dh.Color_Magenta, supplyDesc, solicitation_Page_Count_End, docSerial, supplyLevel)
                supplyDesc = CallByName(CallByName(CallByName(Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                supplyLevel = CallByName(CallByName(CallByName(Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                supplyColor = _dh.Color_Yellow
                supplyExtra = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Atual & ResourceStrings.GetString(82438990) & Unit_SN & ResourceStrings.GetString(82438990) & CStr(solicitation_Page_Count_Begin) & ResourceStrings.GetString(82438990) & supplyDesc & ResourceStrings.GetString(82438990) & docSerial & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, Data_Atual_tmp, Model_Name, Network_Name, Unit_SN, _dh.Ink_Cartridge, _dh.Color_Yellow, supplyDesc, solicitation_Page_Count_End, docSerial, supplyLevel)
                ' The waste-ink row does not come from the batched reply. Its level comes from a
                ' separate QueryValueInt request, and its color is _dh.Color_Na.
                supplyDesc = _dh.Waste_Ink
                supplyLevel = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82336463))
                supplyColor = _dh.Color_Na
                supplyExtra = String.Empty
                ' In this row the supply-type field is _dh.Waste_Ink instead of supplyType, so the
                ' description and the type hold the same value.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Atual & ResourceStrings.GetString(82438990) & Unit_SN & ResourceStrings.GetString(82438990) & CStr(solicitation_Page_Count_Begin) & ResourceStrings.GetString(82438990) & supplyDesc & ResourceStrings.GetString(82438990) & docSerial & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & _dh.Waste_Ink & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                ' Like black, the waste row saves the index 8 counter.
                SaveSupplyLevel(_deviceName, _deviceSerial, Data_Atual_tmp, Model_Name, Network_Name, Unit_SN, _dh.Waste_Ink, _dh.Color_Na, supplyDesc, solicitation_Page_Count_Begin, docSerial, supplyLevel)
            Catch ex As Exception
                ' Each error block is five entries: an opening separator, a timestamped message
                ' naming the failed step, the host address, the exception message, and a closing
                ' separator. GravaLogError is called afterwards.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' Alerts and events are fetched after the supply rows, outside any inner handler. Only
            ' an SnmpException from these calls is caught, by the outer handler; any other
            ' exception reaches the caller.
            Alertas = GetDeviceAlerts(hostAddress, community, versionText)
            ' The event call also receives Unit_SN, the device name and serial, and the index 8
            ' counter, so it depends on the parsing above having completed.
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, versionText, Unit_SN, _deviceName, _deviceSerial, solicitation_Page_Count_Begin)
            ' Both calls share one handler, so if WriteXMLData throws, SaveInventoryReport is not
            ' called.
            Try
                WriteXMLData(hostAddress, community, versionText, Network_Name, Model_Name, Unit_SN, Data_Atual)
                ' SaveInventoryReport receives the values parsed from the reply together with the
                ' fixed Network_Name, Contact and House_Number strings, and the host address.
                SaveInventoryReport(_deviceName, _deviceSerial, Data_Atual, Network_Name, Model_Name, Unit_SN, Street_Address_Line1, Network_Printer_IP_Address, marcaprinter, Street_Address_Line2, Street_Address_Line3, hostAddress, Printer_Id, Contact, House_Number)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' This handler is reached only by an SnmpException raised anywhere in the method that
            ' no inner handler caught. It writes the same five-entry block as the other handlers,
            ' with its own step message.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

#End Region

End Class
