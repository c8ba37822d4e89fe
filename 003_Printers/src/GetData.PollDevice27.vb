' Polls one printer over SNMP and turns its answers into report lines, per-supply detail records,
' an XML file and an inventory record. PollDevice27 sends one GET with a fixed list of OIDs and
' reads the reply strictly by position. It then makes separate value queries for eight
' Suprimento/Disponivel pairs and a waste-ink level, and fetches a text page over HTTP for a
' summed counter. Results build up in the class fields _reportLines and _detailLines, which are
' cleared at the start of every call. Each optional stage catches its own failure, logs it to
' _errorLog through GravaLogError (or ignores it, for the HTTP page), and lets the later stages
' still run.
Imports SnmpSharpNet

Partial Public Class GetData

    '**********************************************************************************************
    '* method: PollDevice27
    '* 
    '* Description: 
    '*   Get data through SNMP v1, v2c and v3 protocol
    '**********************************************************************************************
    Private Sub PollDevice27(ByVal strIpAddress As String, _
                             ByVal strCommunity As String, _
                             ByVal strVersion As String, _
                             ByVal boolExcluiSerial As Boolean)
        ' Only SnmpSharpNet.SnmpException is caught at this level. Any other exception raised
        ' outside the inner Try blocks leaves the method to its caller without being logged here.
        ' That includes a failed CInt on a reply value, an index past the end of VbList, or an
        ' error from the alert calls.
        Try
            Dim strDeviceDate As String
            Dim DateTime_Local As String
            ' Declared as Object, so response.Pdu.VbList below is resolved late-bound at run time,
            ' whichever packet type Target.Request returns.
            Dim response As Object
            Dim objPdu As Pdu
            Dim strSupplyName As String
            Dim intSupplyLevel As Integer
            Dim strSerialDoc As String
            Dim strSupplySerial As String
            Dim strSupplyColor As String
            Dim qtdeCartuchos As Integer
            Dim strNr_Serie As String
            Dim strModel As String
            Dim strDate As String
            Dim strStatus As String
            Dim intContadorCor As Integer
            Dim strSupplyType As String
            Dim arrLines As String()
            Dim intLinha As Integer
            ' Each Suprimento/Disponivel pair is read inside the supply Try block, and the pair's
            ' difference is reported alongside both values.
            Dim intSuprimento1, intDisponivel1, intSuprimento2, intDisponivel2, intSuprimento3, intDisponivel3, _
                intSuprimento4, intDisponivel4, intSuprimento5, intDisponivel5, intSuprimento6, intDisponivel6, _
                intSuprimento7, intDisponivel7, intSuprimento8, intDisponivel8 As Integer

            'Create a new agent parameter object
            Dim oOctetCommunity As New OctetString(strCommunity)
            ' The community string is wrapped as an OctetString here. The protocol version is
            ' filled in by the Select Case below.
            Dim objParms As New AgentParameters(oOctetCommunity)

            ' inVersion and outVersion are used only as arguments to SaveInventoryReport.
            Dim inVersion As String = ResourceStrings.GetString(82443000)
            Dim outVersion As String = ResourceStrings.GetString(82437233)

            ' DateTime_Local is the poll timestamp used in every report line, every detail line,
            ' the XML file and the inventory record. It is a separate read of the clock from
            ' dtDevice_DateTime.
            DateTime_Local = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))

            ' Formatted with its own pattern and used only in the SaveSupplyLevel calls. Because
            ' System.DateTime.Now is read twice, the two stamps can differ if the clock ticks over
            ' between these lines.
            Dim dtDevice_DateTime As String = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both lists are emptied before any network traffic. A poll that fails early therefore
            ' leaves them empty rather than holding the previous device's lines.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version text is upper-cased and trimmed before it is compared, so surrounding
            ' spaces and letter case in strVersion do not matter. If it matches none of the three
            ' cases, objParms.Version is not set here. The packet object assigned in each branch
            ' is replaced by whatever Target.Request returns.
            Select Case strVersion.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    objParms.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet()

                Case ResourceStrings.GetString(82414568)
                    objParms.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet()

                Case ResourceStrings.GetString(82414564)
                    objParms.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet()

            End Select

            'Resolve the Agent address from the user input
            Dim peerIP As New IpAddress(strIpAddress)

            'UDPTarget represents the target of SNMP communications. The arguments are the:
            'peer IP address, port number, timeout and retry count
            Dim Target As New UdpTarget(CType(peerIP, System.Net.IPAddress), 161, 2000, 1)

            ' One GET PDU carries all the OIDs below in a single request. The reply's VbList is
            ' read by index in the same order the OIDs are added. Inserting, removing or
            ' reordering an Add shifts every later VbList(n) read in this method.
            objPdu = New Pdu(PduType.[Get])

            objPdu.VbList.Add(ResourceStrings.GetString(82386066))
            objPdu.VbList.Add(ResourceStrings.GetString(82439233))
            objPdu.VbList.Add(ResourceStrings.GetString(82439209))
            objPdu.VbList.Add(ResourceStrings.GetString(82436139))
            objPdu.VbList.Add(ResourceStrings.GetString(82331539))
            objPdu.VbList.Add(ResourceStrings.GetString(82331496))
            objPdu.VbList.Add(ResourceStrings.GetString(82397990))
            objPdu.VbList.Add(ResourceStrings.GetString(82398015))
            objPdu.VbList.Add(ResourceStrings.GetString(82439498))
            objPdu.VbList.Add(ResourceStrings.GetString(82331421))
            objPdu.VbList.Add(ResourceStrings.GetString(82335991))
            objPdu.VbList.Add(ResourceStrings.GetString(82442369))
            objPdu.VbList.Add(ResourceStrings.GetString(82442309))
            objPdu.VbList.Add(ResourceStrings.GetString(82442279))
            objPdu.VbList.Add(ResourceStrings.GetString(82442715))
            objPdu.VbList.Add(ResourceStrings.GetString(82437954))
            objPdu.VbList.Add(ResourceStrings.GetString(82437894))
            objPdu.VbList.Add(ResourceStrings.GetString(82442932))
            objPdu.VbList.Add(ResourceStrings.GetString(82442856))

            'Send the GET request and wait for a response
            Try
                ' A timeout or protocol failure here raises an exception before any reply value is
                ' read. If it is an SnmpException, it goes to the outer handler at the end of the
                ' method.
                response = Target.Request(objPdu, objParms)
            Finally
                ' Closing in Finally releases the UDP socket whether or not the request succeeded.
                ' All later SNMP reads in this method open their own connections through
                ' QueryValueInt.
                Target.Close()
            End Try

            'Nr. de Serie
            strNr_Serie = response.Pdu.VbList(0).Value.ToString()
            ' The model is a fixed resource value, not a value read from the device. The same
            ' value goes to SaveSupplyLevel, WriteXMLData and SaveInventoryReport.
            strModel = ResourceStrings.GetString(82433320)
            'MAC Address
            Dim strMac As String = response.Pdu.VbList(1).Value.ToString()
            Dim strSysDesc As String = response.Pdu.VbList(2).Value.ToString()

            ' strDate takes a value mapped from the status. A status matching none of the cases
            ' leaves it empty, and it is passed to SaveInventoryReport that way.
            strDate = String.Empty
            strStatus = response.Pdu.VbList(3).Value.ToString()

            Select Case strStatus
                Case ResourceStrings.GetString(82437027)
                    strDate = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    strDate = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    strDate = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    strDate = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    strDate = ResourceStrings.GetString(82436943)

            End Select

            ' strDeviceDate (reply index 4) sits in the fourth field of every report and detail
            ' line built below.
            strDeviceDate = response.Pdu.VbList(4).Value.ToString()
            Dim strIdentification As String = response.Pdu.VbList(5).Value.ToString()

            ' Both capacity fields (indexes 6 and 7) have every occurrence of one resource string
            ' removed from their text before HexToString converts them. The results are only
            ' passed on to SaveInventoryReport.
            Dim strCapacity As String = HexToString(response.Pdu.VbList(6).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim strCapacity_Scan As String = HexToString(response.Pdu.VbList(7).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Indexes 8, 9 and 10 must hold integer text; CInt throws on anything else, and that
            ' exception is not caught by the SnmpException handler. qtdeCartuchos is reused in
            ' every detail line and in several SaveSupplyLevel and alert calls below.
            qtdeCartuchos = CInt(response.Pdu.VbList(8).Value.ToString())
            Dim intContadorCopias As Integer = CInt(response.Pdu.VbList(9).Value.ToString())
            intContadorCor = CInt(response.Pdu.VbList(10).Value.ToString())

            ' Every report line has the same shape: device name, device serial, DateTime_Local and
            ' strDeviceDate joined by one separator string, followed by a label resource and the
            ' value. Only the label and value differ from line to line.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Local & ResourceStrings.GetString(82438990) & _
                strDeviceDate & ResourceStrings.GetString(82436922) & CStr(qtdeCartuchos))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Local & ResourceStrings.GetString(82438990) & _
                strDeviceDate & ResourceStrings.GetString(82443894) & CStr(intContadorCopias))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Local & ResourceStrings.GetString(82438990) & _
                strDeviceDate & ResourceStrings.GetString(82443870) & CStr(intContadorCor))

            'Vamos calcular o nivel dos suprimentos pelos campos: 'Capacidade' e 'Disponivel'
            Try

                ' All sixteen queries run before any of the 24 report lines below is added. If any
                ' query throws, none of the supply report lines for this poll are written, and the
                ' error is logged by the handler below.
                intSuprimento1 = QueryValueInt(strIpAddress, strCommunity, strVersion, ResourceStrings.GetString(82336593))
                intDisponivel1 = QueryValueInt(strIpAddress, strCommunity, strVersion, ResourceStrings.GetString(82336552))
                ' The difference is capacity minus available. For example, Suprimento 100 and
                ' Disponivel 40 give 60. A Disponivel larger than its Suprimento gives a negative
                ' number, which is reported as is.
                Dim intStatus1 As Integer = intSuprimento1 - intDisponivel1
                intSuprimento2 = QueryValueInt(strIpAddress, strCommunity, strVersion, ResourceStrings.GetString(82336515))
                intDisponivel2 = QueryValueInt(strIpAddress, strCommunity, strVersion, ResourceStrings.GetString(82336986))
                Dim intStatus2 As Integer = intSuprimento2 - intDisponivel2
                intSuprimento3 = QueryValueInt(strIpAddress, strCommunity, strVersion, ResourceStrings.GetString(82336949))
                intDisponivel3 = QueryValueInt(strIpAddress, strCommunity, strVersion, ResourceStrings.GetString(82336908))
                Dim intStatus3 As Integer = intSuprimento3 - intDisponivel3
                intSuprimento4 = QueryValueInt(strIpAddress, strCommunity, strVersion, ResourceStrings.GetString(82336871))
                intDisponivel4 = QueryValueInt(strIpAddress, strCommunity, strVersion, ResourceStrings.GetString(82336830))
                Dim intStatus4 As Integer = intSuprimento4 - intDisponivel4
                intSuprimento5 = QueryValueInt(strIpAddress, strCommunity, strVersion, ResourceStrings.GetString(82336777))
                intDisponivel5 = QueryValueInt(strIpAddress, strCommunity, strVersion, ResourceStrings.GetString(82337248))
                Dim intStatus5 As Integer = intSuprimento5 - intDisponivel5
                intSuprimento6 = QueryValueInt(strIpAddress, strCommunity, strVersion, ResourceStrings.GetString(82337211))
                intDisponivel6 = QueryValueInt(strIpAddress, strCommunity, strVersion, ResourceStrings.GetString(82337170))
                Dim intStatus6 As Integer = intSuprimento6 - intDisponivel6
                intSuprimento7 = QueryValueInt(strIpAddress, strCommunity, strVersion, ResourceStrings.GetString(82337133))
                intDisponivel7 = QueryValueInt(strIpAddress, strCommunity, strVersion, ResourceStrings.GetString(82337092))
                Dim intStatus7 As Integer = intSuprimento7 - intDisponivel7
                intSuprimento8 = QueryValueInt(strIpAddress, strCommunity, strVersion, ResourceStrings.GetString(82337055))
                intDisponivel8 = QueryValueInt(strIpAddress, strCommunity, strVersion, ResourceStrings.GetString(82337526))
                Dim intStatus8 As Integer = intSuprimento8 - intDisponivel8

                ' For each of the eight supplies, three lines follow in a fixed order: the
                ' Suprimento value, the computed difference, then the Disponivel value, each with
                ' its own label resource.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Local & ResourceStrings.GetString(82438990) & _
                    strDeviceDate & ResourceStrings.GetString(82380239) & CStr(intSuprimento1))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Local & ResourceStrings.GetString(82438990) & _
                    strDeviceDate & ResourceStrings.GetString(82380222) & CStr(intStatus1))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Local & ResourceStrings.GetString(82438990) & _
                    strDeviceDate & ResourceStrings.GetString(82380196) & CStr(intDisponivel1))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Local & ResourceStrings.GetString(82438990) & _
                    strDeviceDate & ResourceStrings.GetString(82379870) & CStr(intSuprimento2))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Local & ResourceStrings.GetString(82438990) & _
                    strDeviceDate & ResourceStrings.GetString(82380173) & CStr(intStatus2))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Local & ResourceStrings.GetString(82438990) & _
                    strDeviceDate & ResourceStrings.GetString(82380147) & CStr(intDisponivel2))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Local & ResourceStrings.GetString(82438990) & _
                    strDeviceDate & ResourceStrings.GetString(82392937) & CStr(intSuprimento3))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Local & ResourceStrings.GetString(82438990) & _
                    strDeviceDate & ResourceStrings.GetString(82330673) & CStr(intStatus3))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Local & ResourceStrings.GetString(82438990) & _
                    strDeviceDate & ResourceStrings.GetString(82330663) & CStr(intDisponivel3))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Local & ResourceStrings.GetString(82438990) & _
                    strDeviceDate & ResourceStrings.GetString(82337453) & CStr(intSuprimento4))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Local & ResourceStrings.GetString(82438990) & _
                    strDeviceDate & ResourceStrings.GetString(82337413) & CStr(intStatus4))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Local & ResourceStrings.GetString(82438990) & _
                    strDeviceDate & ResourceStrings.GetString(82337436) & CStr(intDisponivel4))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Local & ResourceStrings.GetString(82438990) & _
                    strDeviceDate & ResourceStrings.GetString(82349351) & CStr(intSuprimento5))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Local & ResourceStrings.GetString(82438990) & _
                    strDeviceDate & ResourceStrings.GetString(82330775) & CStr(intStatus5))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Local & ResourceStrings.GetString(82438990) & _
                    strDeviceDate & ResourceStrings.GetString(82330749) & CStr(intDisponivel5))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Local & ResourceStrings.GetString(82438990) & _
                    strDeviceDate & ResourceStrings.GetString(82395569) & CStr(intSuprimento6))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Local & ResourceStrings.GetString(82438990) & _
                    strDeviceDate & ResourceStrings.GetString(82330722) & CStr(intStatus6))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Local & ResourceStrings.GetString(82438990) & _
                    strDeviceDate & ResourceStrings.GetString(82330696) & CStr(intDisponivel6))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Local & ResourceStrings.GetString(82438990) & _
                    strDeviceDate & ResourceStrings.GetString(82337387) & CStr(intSuprimento7))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Local & ResourceStrings.GetString(82438990) & _
                    strDeviceDate & ResourceStrings.GetString(82337343) & CStr(intStatus7))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Local & ResourceStrings.GetString(82438990) & _
                    strDeviceDate & ResourceStrings.GetString(82337360) & CStr(intDisponivel7))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Local & ResourceStrings.GetString(82438990) & _
                    strDeviceDate & ResourceStrings.GetString(82401323) & CStr(intSuprimento8))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Local & ResourceStrings.GetString(82438990) & _
                    strDeviceDate & ResourceStrings.GetString(82337285) & CStr(intStatus8))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Local & ResourceStrings.GetString(82438990) & _
                    strDeviceDate & ResourceStrings.GetString(82337307) & CStr(intDisponivel8))

            Catch ex As Exception

                ' The error entry is five lines: an opening marker, a timestamped message, the
                ' device IP, the exception message, and a closing marker. GravaLogError then
                ' writes them out. The same pattern repeats in each handler, differing only in the
                ' message resource.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & strIpAddress)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            Try
                ' The page is fetched from a URL built as a prefix, the device IP and a suffix.
                ' The response text is split on carriage returns only, so each element is one line
                ' of the page.
                arrLines = Web_Request(ResourceStrings.GetString(82389888) & strIpAddress & ResourceStrings.GetString(82335791), ResourceStrings.GetString(82336252)).ToString().Split(New Char() {ControlChars.Cr})
                intLinha = 0

                ' Each line is traced with its zero-based position, which shows which positions
                ' hold which values when the indexes used below need checking.
                For Each strLine As String In arrLines
                    _logger.TraceLog(ResourceStrings.GetString(82334399), ResourceStrings.GetString(82337744) & CStr(intLinha) & ResourceStrings.GetString(82337743) & strLine)
                    intLinha = intLinha + 1
                Next

                ' The total is the sum of the page's lines at positions 43 and 44. For example,
                ' "120" and "30" give 150.
                Dim intTotal As Integer = CInt(arrLines(43)) + CInt(arrLines(44))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Local & ResourceStrings.GetString(82438990) & _
                    strDeviceDate & ResourceStrings.GetString(82437485) & CStr(intTotal))

            Catch ex As Exception

            End Try

            ' strSerialDoc and strSupplyType are set once and shared by all four colour detail
            ' lines. The waste-ink entry writes _dh.Waste_Ink in the type field instead of
            ' strSupplyType.
            Try
                strSupplyName = String.Empty
                strSerialDoc = CStr(_dh.Spl_Serial_Doc)
                strSupplySerial = String.Empty
                strSupplyType = _dh.Ink_Cartridge
                intSupplyLevel = 0
                strSupplyColor = String.Empty

                'Black
                strSupplyName = response.Pdu.VbList(11).Value.ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                ' The supply name read just above has every occurrence of the field separator
                ' removed. Without this, a name containing the separator would shift the fields of
                ' the detail line. Index 12 must be integer text, or CInt throws.
                intSupplyLevel = CInt(response.Pdu.VbList(12).Value.ToString())
                strSupplyColor = _dh.Color_Black
                strSupplySerial = String.Empty
                ' A detail line has eleven fields joined by the same separator. They are device
                ' name, device serial, DateTime_Local, strDeviceDate, cartridge count, supply
                ' name, strSerialDoc, an empty supply serial, the supply type, the level and the
                ' colour.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Local & ResourceStrings.GetString(82438990) & _
                    strDeviceDate & ResourceStrings.GetString(82438990) & CStr(qtdeCartuchos) & ResourceStrings.GetString(82438990) & strSupplyName & ResourceStrings.GetString(82438990) & _
                    strSerialDoc & ResourceStrings.GetString(82438990) & strSupplySerial & ResourceStrings.GetString(82438990) & strSupplyType & ResourceStrings.GetString(82438990) & _
                    CStr(intSupplyLevel) & ResourceStrings.GetString(82438990) & strSupplyColor)
                ' The detail line is added before the save. If SaveSupplyLevel throws, this
                ' colour's line is kept, but the remaining colours and the waste-ink entry are
                ' skipped.
                SaveSupplyLevel(_deviceName, _deviceSerial, dtDevice_DateTime, strNr_Serie, strModel, strDeviceDate, _dh.Ink_Cartridge, _dh.Color_Black, strSupplyName, qtdeCartuchos, strSerialDoc, intSupplyLevel)

                'Cyan
                strSupplyName = response.Pdu.VbList(13).Value.ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                ' Cyan uses reply indexes 13 and 14. Magenta uses 15 and 16, and yellow uses 17
                ' and 18, following the name-then-level order of the OIDs added above.
                intSupplyLevel = CInt(response.Pdu.VbList(14).Value.ToString())
                strSupplyColor = _dh.Color_Cyan
                strSupplySerial = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Local & ResourceStrings.GetString(82438990) & _
                    strDeviceDate & ResourceStrings.GetString(82438990) & CStr(qtdeCartuchos) & ResourceStrings.GetString(82438990) & strSupplyName & ResourceStrings.GetString(82438990) & _
                    strSerialDoc & ResourceStrings.GetString(82438990) & strSupplySerial & ResourceStrings.GetString(82438990) & strSupplyType & ResourceStrings.GetString(82438990) & _
                    CStr(intSupplyLevel) & ResourceStrings.GetString(82438990) & strSupplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dtDevice_DateTime, strNr_Serie, strModel, strDeviceDate, _dh.Ink_Cartridge, _dh.Color_Cyan, strSupplyName, intContadorCor, strSerialDoc, intSupplyLevel)

                'Magenta
                strSupplyName = response.Pdu.VbList(15).Value.ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                intSupplyLevel = CInt(response.Pdu.VbList(16).Value.ToString())
                strSupplyColor = _dh.Color_Magenta
                strSupplySerial = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Local & ResourceStrings.GetString(82438990) & _
                    strDeviceDate & ResourceStrings.GetString(82438990) & CStr(qtdeCartuchos) & ResourceStrings.GetString(82438990) & strSupplyName & ResourceStrings.GetString(82438990) & _
                    strSerialDoc & ResourceStrings.GetString(82438990) & strSupplySerial & ResourceStrings.GetString(82438990) & strSupplyType & ResourceStrings.GetString(82438990) & _
                    CStr(intSupplyLevel) & ResourceStrings.GetString(82438990) & strSupplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dtDevice_DateTime, strNr_Serie, strModel, strDeviceDate, _dh.Ink_Cartridge, _dh.Color_Magenta, strSupplyName, intContadorCor, strSerialDoc, intSupplyLevel)

                'Yellow
                strSupplyName = response.Pdu.VbList(17).Value.ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                intSupplyLevel = CInt(response.Pdu.VbList(18).Value.ToString())
                strSupplyColor = _dh.Color_Yellow
                strSupplySerial = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Local & ResourceStrings.GetString(82438990) & _
                    strDeviceDate & ResourceStrings.GetString(82438990) & CStr(qtdeCartuchos) & ResourceStrings.GetString(82438990) & strSupplyName & ResourceStrings.GetString(82438990) & _
                    strSerialDoc & ResourceStrings.GetString(82438990) & strSupplySerial & ResourceStrings.GetString(82438990) & strSupplyType & ResourceStrings.GetString(82438990) & _
                    CStr(intSupplyLevel) & ResourceStrings.GetString(82438990) & strSupplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dtDevice_DateTime, strNr_Serie, strModel, strDeviceDate, _dh.Ink_Cartridge, _dh.Color_Yellow, strSupplyName, intContadorCor, strSerialDoc, intSupplyLevel)

                'Waste Ink
                strSupplyName = _dh.Waste_Ink
                ' Unlike the four colours, the waste-ink level comes from a separate query rather
                ' than the main GET reply. Its name is the fixed _dh.Waste_Ink value, not text
                ' from the device.
                intSupplyLevel = QueryValueInt(strIpAddress, strCommunity, strVersion, ResourceStrings.GetString(82336463))
                strSupplyColor = _dh.Color_Na
                strSupplySerial = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Local & ResourceStrings.GetString(82438990) & _
                    strDeviceDate & ResourceStrings.GetString(82438990) & CStr(qtdeCartuchos) & ResourceStrings.GetString(82438990) & strSupplyName & ResourceStrings.GetString(82438990) & _
                    strSerialDoc & ResourceStrings.GetString(82438990) & strSupplySerial & ResourceStrings.GetString(82438990) & _dh.Waste_Ink & ResourceStrings.GetString(82438990) & _
                    CStr(intSupplyLevel) & ResourceStrings.GetString(82438990) & strSupplyColor)
                ' The waste-ink record is saved with _dh.Waste_Ink as its type and _dh.Color_Na as
                ' its colour.
                SaveSupplyLevel(_deviceName, _deviceSerial, dtDevice_DateTime, strNr_Serie, strModel, strDeviceDate, _dh.Waste_Ink, _dh.Color_Na, strSupplyName, qtdeCartuchos, strSerialDoc, intSupplyLevel)

            Catch ex As Exception

                ' Reached when any read, conversion or save in the supply block fails. Colours
                ' already added and saved before the failure stay in _detailLines and the store.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & strIpAddress)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            ' Both alert calls run after the supply stages whatever their outcome. They are
            ' outside any inner Try, so an exception here also skips the XML and inventory step.
            Alertas = GetDeviceAlerts(strIpAddress, strCommunity, strVersion)
            ' This call receives the device date, name, serial and cartridge count, in addition to
            ' the connection details the first call gets.
            Eventos = _deviceEvents.GetDeviceAlerts(strIpAddress, strCommunity, strVersion, strDeviceDate, _deviceName, _deviceSerial, qtdeCartuchos)

            'Vamos gravar o arquivo XML
            Try

                ' The XML is written before the device record. If WriteXMLData throws,
                ' SaveInventoryReport is skipped and only the error is logged.
                WriteXMLData(strIpAddress, strCommunity, strVersion, strModel, strNr_Serie, strDeviceDate, DateTime_Local)

                ' Receives the values gathered above. Those are the reply fields, the converted
                ' capacities, strDate as mapped from the status, the fixed model and the two
                ' version resources.
                SaveInventoryReport(_deviceName,
                               _deviceSerial,
                               DateTime_Local,
                               strModel,
                               strNr_Serie,
                               strDeviceDate,
                               strIdentification,
                               strSysDesc,
                               strDate,
                               strCapacity,
                               strCapacity_Scan,
                               strIpAddress,
                               strMac,
                               inVersion,
                               outVersion)

            Catch ex As Exception

                ' This handler's message resource differs from the one used in the supply
                ' handlers.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & strIpAddress)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

        Catch ex As SnmpSharpNet.SnmpException

            ' The final handler, for SNMP failures anywhere in the method not caught by an inner
            ' block, most directly a failed Target.Request. Everything after the point of failure
            ' is skipped, and only the lists and records completed so far remain.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & strIpAddress)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

End Class
