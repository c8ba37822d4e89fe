' Gathers inventory and page-counter data from a network printer and turns it into report lines,
' an XML write and a saved inventory record. Each of the two routines first sends one SNMP Get
' request built with the SnmpSharpNet library and reads the reply's values by position.
' CollectPrinterData3 then takes its page counters from three web requests to the printer, with a
' second URL prefix as fallback, and adds further counters through QueryValueInt.
' CollectBasicPrinterData takes every counter from the SNMP reply itself. Both clear and refill
' the shared _reportLines list, stamp every line with one timestamp, and add failures as framed
' blocks to _errorLog before calling GravaLogError.
Imports System.Data.OleDb
Imports System.Data
Imports System.Xml.XPath
Imports System.Net.Sockets
Imports System.Threading
Imports System.Text
Imports System.Security.Cryptography
Imports SnmpSharpNet
Imports System.Management

Partial Public Class GetData

    ' SNMP based data collection methods

    'SNMP Based Data
    Private Sub CollectPrinterData3(ByVal MyIpaddress As String,
                                      ByVal MyCommunity As String,
                                      ByVal MyVersion As String)

        ' Sends one SNMP Get for six values, then reads page counters from web requests, writes
        ' report lines, runs the toner and fuser routines and saves the result. Only SnmpException
        ' is caught at this level, so a failed CInt or parse in the field reads before the counter
        ' block passes to the caller.
        Try
            Dim MyPdu As Pdu
            Dim MyResult As Object

            ' The community string becomes the credential in the agent parameters, and the
            ' protocol version is set on them just below.
            Dim MyOctet As OctetString = New OctetString(MyCommunity)
            Dim MyAgentParam As AgentParameters = New AgentParameters(MyOctet)

            ' Type and firmware are fixed resource values rather than device readings, and
            ' PrinterDateTime is taken once so that every report line and the saved report carry
            ' the same stamp.
            Dim printerType As String = ResourceStrings.GetString(82443000)
            Dim printerFirmware As String = ResourceStrings.GetString(82439333)
            Dim PrinterDateTime As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim PrinterDate As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Cleared before anything is added, so lines from a previously collected device do not
            ' carry over into this one.
            _reportLines.Clear()

            ' The version is upper-cased and trimmed first, so case and surrounding spaces in the
            ' caller's value make no difference. If no case matches, the version stays at the
            ' AgentParameters default and MyResult stays unassigned until the request sets it.
            Select Case (MyVersion.ToUpper().Trim())
                Case ResourceStrings.GetString(82414588)
                    MyAgentParam.Version = SnmpVersion.Ver1
                    MyResult = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    MyAgentParam.Version = SnmpVersion.Ver2
                    MyResult = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    MyAgentParam.Version = SnmpVersion.Ver3
                    MyResult = New SnmpV3Packet()
            End Select
            ' The address string is parsed by the SNMP library type and then cast to
            ' System.Net.IPAddress, the type UdpTarget takes; 161 is the standard SNMP agent port.
            Dim MyIp As IpAddress = New IpAddress(MyIpaddress)

            'Ip, Port Number, Timeout, Retries
            Dim MyTarget As UdpTarget = New UdpTarget(CType(MyIp, System.Net.IPAddress), 161, 2000, 1)

            ' The reads below pass positions 0 through 5, one for each entry added here, so the
            ' two lists must stay in step when either is edited.
            MyPdu = New Pdu(PduType.Get)

            MyPdu.VbList.Add(ResourceStrings.GetString(82386066))
            MyPdu.VbList.Add(ResourceStrings.GetString(82368311))
            MyPdu.VbList.Add(ResourceStrings.GetString(82370789))
            MyPdu.VbList.Add(ResourceStrings.GetString(82439233))
            MyPdu.VbList.Add(ResourceStrings.GetString(82442456))
            MyPdu.VbList.Add(ResourceStrings.GetString(82439498))

            ' Close runs in Finally so the UDP socket is released even when Request throws, and
            ' the exception still reaches the SnmpException handler.
            Try
                MyResult = MyTarget.Request(MyPdu, MyAgentParam)
            Finally
                MyTarget.Close()
            End Try
            ' Each field read is a chain of three late-bound lookups whose names come from
            ' ResourceStrings, with a position passed to the middle one; here position 5 is turned
            ' into text and then into an Integer, and a non-numeric value throws
            ' InvalidCastException.
            Dim page_count As Integer = CInt(CallByName(CallByName(CallByName(MyResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            ' The text at position 2 has five resource substrings removed before HexToString
            ' converts it.
            Dim mac_ADDR As String = HexToString(CallByName(CallByName(CallByName(MyResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' The serial is a fixed resource value, not read from the device.
            Dim printer_Serial As String = ResourceStrings.GetString(82433432)

            ' The model is the text at position 0, used as is.
            Dim printerModel As String = CallByName(CallByName(CallByName(MyResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' The status at position 1 gets the same substring removal and HexToString conversion
            ' as the address above.
            Dim printerStatus As String = HexToString(CallByName(CallByName(CallByName(MyResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Location is read from position 4 and contact from position 3, both kept as plain
            ' text.
            Dim printerLocation As String = CallByName(CallByName(CallByName(MyResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            Dim printerContact As String = CallByName(CallByName(CallByName(MyResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' This block and its fallback each produce the eight report lines and the toner calls,
            ' so a failure at any step here sends the whole sequence to the fallback.
            Try
                Dim pages_mono As Integer
                Dim pages_color As Integer
                Dim pages_total As Integer

                ' The three requests share one URL built from prefix, IP and suffix and differ
                ' only in their second argument; each response is split into lines on carriage
                ' return.
                Dim tokens10 As String() = Web_Request(ResourceStrings.GetString(82389888) + MyIpaddress + ResourceStrings.GetString(82375531), ResourceStrings.GetString(82375485)).ToString().Split(Global.Microsoft.VisualBasic.ChrW(13))
                Dim tokens11 As String() = Web_Request(ResourceStrings.GetString(82389888) + MyIpaddress + ResourceStrings.GetString(82375531), ResourceStrings.GetString(82375889)).ToString().Split(Global.Microsoft.VisualBasic.ChrW(13))
                Dim tokens12 As String() = Web_Request(ResourceStrings.GetString(82389888) + MyIpaddress + ResourceStrings.GetString(82375531), ResourceStrings.GetString(82376466)).ToString().Split(Global.Microsoft.VisualBasic.ChrW(13))

                ' The counter comes from the response's second line: the text before the first
                ' '.', with the report's field separator string removed and trimmed. For example,
                ' "  2450.00" gives 2450. A response with fewer than two lines throws
                ' IndexOutOfRangeException, which sends control to the fallback.
                Dim tokens_mono As String() = tokens10(1).Split(Global.Microsoft.VisualBasic.ChrW(46))
                pages_mono = CInt(tokens_mono(0).Replace(ResourceStrings.GetString(82438990), String.Empty).Trim())

                Dim tokens_color As String() = tokens11(1).Split(Global.Microsoft.VisualBasic.ChrW(46))
                pages_color = CInt(tokens_color(0).Replace(ResourceStrings.GetString(82438990), String.Empty).Trim())

                Dim tokens_total As String() = tokens12(1).Split(Global.Microsoft.VisualBasic.ChrW(46))
                pages_total = CInt(tokens_total(0).Replace(ResourceStrings.GetString(82438990), String.Empty).Trim())

                ' The computed total is the sum of the two counters, for example 1800 mono plus
                ' 650 color gives 2450, and it is reported next to the printer's own pages_total.
                Dim Page_Total As Integer = pages_color + pages_mono

                ' Each QueryValueInt call is a separate SNMP query to the same device; CountTotal
                ' is the sum of the mono and color results.
                Dim CountMono As Integer = QueryValueInt(MyIpaddress, MyCommunity, MyVersion, ResourceStrings.GetString(82372839))
                Dim CountColor As Integer = QueryValueInt(MyIpaddress, MyCommunity, MyVersion, ResourceStrings.GetString(82372784))
                Dim CountTotal As Integer = CountColor + CountMono
                QueryValueInt(MyIpaddress, MyCommunity, MyVersion, ResourceStrings.GetString(82372749))

                ' Every line has the same prefix of device name, serial, timestamp and status
                ' joined by the separator string, followed by a resource label and a value; only
                ' the label and the value change from line to line.
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + PrinterDateTime + ResourceStrings.GetString(82438990) + printerStatus + ResourceStrings.GetString(82436922) + CStr(pages_total))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + PrinterDateTime + ResourceStrings.GetString(82438990) + printerStatus + ResourceStrings.GetString(82443894) + CStr(pages_mono))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + PrinterDateTime + ResourceStrings.GetString(82438990) + printerStatus + ResourceStrings.GetString(82443870) + CStr(pages_color))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + PrinterDateTime + ResourceStrings.GetString(82438990) + printerStatus + ResourceStrings.GetString(82443833) + CStr(Page_Total))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + PrinterDateTime + ResourceStrings.GetString(82438990) + printerStatus + ResourceStrings.GetString(82381431) + CStr(page_count))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + PrinterDateTime + ResourceStrings.GetString(82438990) + printerStatus + ResourceStrings.GetString(82313763) + CStr(CountTotal))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + PrinterDateTime + ResourceStrings.GetString(82438990) + printerStatus + ResourceStrings.GetString(82313743) + CStr(CountColor))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + PrinterDateTime + ResourceStrings.GetString(82438990) + printerStatus + ResourceStrings.GetString(82314209) + CStr(CountMono))

                ' The four toner routines and the fuser routine run after the report lines. Each
                ' receives the model, the status, the printer's total and the color count.
                HP_TonerOnly_BCMY_SNMP_BK(MyIpaddress, MyCommunity, MyVersion, _deviceName, _deviceSerial, printerModel, printerStatus, pages_total, pages_color)
                HP_TonerOnly_BCMY_SNMP_CY(MyIpaddress, MyCommunity, MyVersion, _deviceName, _deviceSerial, printerModel, printerStatus, pages_total, pages_color)
                HP_TonerOnly_BCMY_SNMP_MG(MyIpaddress, MyCommunity, MyVersion, _deviceName, _deviceSerial, printerModel, printerStatus, pages_total, pages_color)
                HP_TonerOnly_BCMY_SNMP_YL(MyIpaddress, MyCommunity, MyVersion, _deviceName, _deviceSerial, printerModel, printerStatus, pages_total, pages_color)
                HP_Fuser(MyIpaddress, MyCommunity, MyVersion, _deviceName, _deviceSerial, printerModel, printerStatus, pages_total, pages_color)


            Catch ex3 As Exception
                'No Web Page was available, attempting to get counter using other method

                Try
                    ' The fallback repeats the same sequence with a different URL prefix.
                    ' page_count, model and status come from the SNMP reply read before the first
                    ' attempt.
                    Dim pages_mono As Integer
                    Dim pages_color As Integer
                    Dim pages_total As Integer

                    Dim tokens10 As String() = Web_Request(ResourceStrings.GetString(82381403) + MyIpaddress + ResourceStrings.GetString(82375531), ResourceStrings.GetString(82375485)).ToString().Split(Global.Microsoft.VisualBasic.ChrW(13))
                    Dim tokens11 As String() = Web_Request(ResourceStrings.GetString(82381403) + MyIpaddress + ResourceStrings.GetString(82375531), ResourceStrings.GetString(82375889)).ToString().Split(Global.Microsoft.VisualBasic.ChrW(13))
                    Dim tokens12 As String() = Web_Request(ResourceStrings.GetString(82381403) + MyIpaddress + ResourceStrings.GetString(82375531), ResourceStrings.GetString(82376466)).ToString().Split(Global.Microsoft.VisualBasic.ChrW(13))

                    Dim tokens_mono As String() = tokens10(1).Split(Global.Microsoft.VisualBasic.ChrW(46))
                    pages_mono = CInt(tokens_mono(0).Replace(ResourceStrings.GetString(82438990), String.Empty).Trim())

                    Dim tokens_color As String() = tokens11(1).Split(Global.Microsoft.VisualBasic.ChrW(46))
                    pages_color = CInt(tokens_color(0).Replace(ResourceStrings.GetString(82438990), String.Empty).Trim())

                    Dim tokens_total As String() = tokens12(1).Split(Global.Microsoft.VisualBasic.ChrW(46))
                    pages_total = CInt(tokens_total(0).Replace(ResourceStrings.GetString(82438990), String.Empty).Trim())

                    Dim Page_Total As Integer = pages_color + pages_mono

                    Dim CountMono As Integer = QueryValueInt(MyIpaddress, MyCommunity, MyVersion, ResourceStrings.GetString(82372839))
                    Dim CountColor As Integer = QueryValueInt(MyIpaddress, MyCommunity, MyVersion, ResourceStrings.GetString(82372784))
                    Dim CountTotal As Integer = CountColor + CountMono
                    QueryValueInt(MyIpaddress, MyCommunity, MyVersion, ResourceStrings.GetString(82372749))

                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + PrinterDateTime + ResourceStrings.GetString(82438990) + printerStatus + ResourceStrings.GetString(82436922) + CStr(pages_total))
                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + PrinterDateTime + ResourceStrings.GetString(82438990) + printerStatus + ResourceStrings.GetString(82443894) + CStr(pages_mono))
                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + PrinterDateTime + ResourceStrings.GetString(82438990) + printerStatus + ResourceStrings.GetString(82443870) + CStr(pages_color))
                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + PrinterDateTime + ResourceStrings.GetString(82438990) + printerStatus + ResourceStrings.GetString(82443833) + CStr(Page_Total))
                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + PrinterDateTime + ResourceStrings.GetString(82438990) + printerStatus + ResourceStrings.GetString(82381431) + CStr(page_count))
                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + PrinterDateTime + ResourceStrings.GetString(82438990) + printerStatus + ResourceStrings.GetString(82313763) + CStr(CountTotal))
                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + PrinterDateTime + ResourceStrings.GetString(82438990) + printerStatus + ResourceStrings.GetString(82313743) + CStr(CountColor))
                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + PrinterDateTime + ResourceStrings.GetString(82438990) + printerStatus + ResourceStrings.GetString(82314209) + CStr(CountMono))

                    HP_TonerOnly_BCMY_SNMP_BK(MyIpaddress, MyCommunity, MyVersion, _deviceName, _deviceSerial, printerModel, printerStatus, pages_total, pages_color)
                    HP_TonerOnly_BCMY_SNMP_CY(MyIpaddress, MyCommunity, MyVersion, _deviceName, _deviceSerial, printerModel, printerStatus, pages_total, pages_color)
                    HP_TonerOnly_BCMY_SNMP_MG(MyIpaddress, MyCommunity, MyVersion, _deviceName, _deviceSerial, printerModel, printerStatus, pages_total, pages_color)
                    HP_TonerOnly_BCMY_SNMP_YL(MyIpaddress, MyCommunity, MyVersion, _deviceName, _deviceSerial, printerModel, printerStatus, pages_total, pages_color)
                    HP_Fuser(MyIpaddress, MyCommunity, MyVersion, _deviceName, _deviceSerial, printerModel, printerStatus, pages_total, pages_color)

                Catch ex4 As Exception
                End Try

                ' These trace entries are written whenever the first web attempt failed, even if
                ' the fallback succeeded. A fallback failure is swallowed by its empty Catch and
                ' leaves no entry of its own.
                _logger.TraceLog(ResourceStrings.GetString(82314176), ResourceStrings.GetString(82314147))
                _logger.TraceLog(ResourceStrings.GetString(82314176), ex3.Message)
            End Try

            ' Saving runs whether or not the counter blocks succeeded, so the inventory record
            ' depends only on the SNMP fields.
            Try
                ' If WriteXMLData throws, SaveInventoryReport is skipped and only the error block
                ' below is recorded.
                WriteXMLData(MyIpaddress, MyCommunity, MyVersion, printer_Serial, printerModel, printerStatus, PrinterDateTime)

                ' The three String.Empty arguments fill inventory fields that this routine does
                ' not collect.
                SaveInventoryReport(_deviceName, _deviceSerial, PrinterDateTime, printer_Serial, printerModel, printerStatus, mac_ADDR, printerLocation, String.Empty, String.Empty, String.Empty, MyIpaddress, printerContact, printerType, printerFirmware)
            Catch ex22 As Exception

                ' Each error block has the same delimiter line before and after it, and each inner
                ' line starts with the current time, not PrinterDateTime. GravaLogError is called
                ' once the block is complete.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex22.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex1 As SnmpException
            ' The SNMP failure block records the target IP as well as the exception message.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82391955))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + MyIpaddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex1.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    'SNMP Based Data
    Private Sub CollectBasicPrinterData(ByVal MyIpaddress As String, ByVal MyCommunity As String, ByVal MyVersion As String)
        ' Does the same job as CollectPrinterData3 using a single SNMP Get of eight values and no
        ' web requests. It writes four report lines instead of eight and calls one toner routine
        ' instead of five. As in the other routine, only SnmpException is caught at this level.
        Try
            Dim MyOctet As OctetString = New OctetString(MyCommunity)
            Dim MyAgentParam As AgentParameters = New AgentParameters(MyOctet)
            Dim MyResult As Object
            Dim printerModel As String

            Dim printerType As String = ResourceStrings.GetString(82443000)
            Dim printerFirmware As String = ResourceStrings.GetString(82439333)
            ' Captured once, so all four lines and the saved report share this timestamp.
            Dim PrinterDateTime As String = Format(Date.Now, ResourceStrings.GetString(82439080))

            _reportLines.Clear()

            ' Same version mapping as in CollectPrinterData3: the value is normalized first, and
            ' an unmatched value leaves the library default in place.
            Select Case (MyVersion.ToUpper().Trim())
                Case ResourceStrings.GetString(82414588)
                    MyAgentParam.Version = SnmpVersion.Ver1
                    MyResult = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    MyAgentParam.Version = SnmpVersion.Ver2
                    MyResult = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    MyAgentParam.Version = SnmpVersion.Ver3
                    MyResult = New SnmpV3Packet()
            End Select
            Dim MyIp As IpAddress = New IpAddress(MyIpaddress)

            'Ip, Port Number, Timeout, Retries
            Dim MyTarget As UdpTarget = New UdpTarget(CType(MyIp, System.Net.IPAddress), 161, 2000, 1)

            ' Positions 0 through 7 are read below. Positions 1 and 5 differ from the other
            ' routine's list, and positions 6 and 7 are the same strings that CollectPrinterData3
            ' passes to QueryValueInt for its mono and color counts.
            Dim MyPdu As Pdu = New Pdu(PduType.Get)
            MyPdu.VbList.Add(ResourceStrings.GetString(82386066))
            MyPdu.VbList.Add(ResourceStrings.GetString(82390088))
            MyPdu.VbList.Add(ResourceStrings.GetString(82370789))
            MyPdu.VbList.Add(ResourceStrings.GetString(82439233))
            MyPdu.VbList.Add(ResourceStrings.GetString(82442456))
            MyPdu.VbList.Add(ResourceStrings.GetString(82370678))
            MyPdu.VbList.Add(ResourceStrings.GetString(82372839))
            MyPdu.VbList.Add(ResourceStrings.GetString(82372784))


            ' As before, Close in Finally releases the socket whether or not the request succeeds.
            Try
                MyResult = MyTarget.Request(MyPdu, MyAgentParam)
            Finally
                MyTarget.Close()
            End Try

            ' page_count and pages_total both read position 5, so they always hold the same
            ' number; page_count is not written to any report line here.
            Dim page_count As Integer = CInt(CallByName(CallByName(CallByName(MyResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            ' The address at position 2 gets the same substring removal and HexToString conversion
            ' as in CollectPrinterData3.
            Dim mac_ADDR As String = HexToString(CallByName(CallByName(CallByName(MyResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim printer_Serial As String = ResourceStrings.GetString(82433432)

            printerModel = CallByName(CallByName(CallByName(MyResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' The status here is the raw text at position 1, without the HexToString step the
            ' other routine applies, so the two routines can report the same device's status
            ' differently.
            Dim printerstatus As String = CallByName(CallByName(CallByName(MyResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            Dim printerLocation As String = CallByName(CallByName(CallByName(MyResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            Dim printerContact As String = CallByName(CallByName(CallByName(MyResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' Positions 5, 6 and 7 each go through CInt, and any non-numeric value throws an
            ' exception that is not handled in this routine.
            Dim pages_total As Integer = CInt(CallByName(CallByName(CallByName(MyResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim pages_mono As Integer = CInt(CallByName(CallByName(CallByName(MyResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim pages_color As Integer = CInt(CallByName(CallByName(CallByName(MyResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            ' Sum of the two SNMP counters, for example 900 mono plus 100 color gives 1000,
            ' reported next to the device's own pages_total.
            Dim Page_Total As Integer = pages_color + pages_mono

            ' Same line layout as in CollectPrinterData3, with only the total, mono, color and
            ' computed-total labels written.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + PrinterDateTime + ResourceStrings.GetString(82438990) + printerstatus + ResourceStrings.GetString(82436922) + CStr(pages_total))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + PrinterDateTime + ResourceStrings.GetString(82438990) + printerstatus + ResourceStrings.GetString(82443894) + CStr(pages_mono))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + PrinterDateTime + ResourceStrings.GetString(82438990) + printerstatus + ResourceStrings.GetString(82443870) + CStr(pages_color))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + PrinterDateTime + ResourceStrings.GetString(82438990) + printerstatus + ResourceStrings.GetString(82443833) + CStr(Page_Total))

            ' One combined toner routine replaces the four per-color calls and the fuser call of
            ' the other routine.
            HP_TonerOnly_BCMY_SNMP(MyIpaddress, MyCommunity, MyVersion, _deviceName, _deviceSerial, printerModel, printerstatus, pages_total, pages_color)

            Try
                ' Same save sequence as before: a failing XML write skips the inventory save.
                WriteXMLData(MyIpaddress, MyCommunity, MyVersion, printer_Serial, printerModel, printerstatus, PrinterDateTime)
                SaveInventoryReport(_deviceName, _deviceSerial, PrinterDateTime, printer_Serial, printerModel, printerstatus, mac_ADDR, printerLocation, String.Empty, String.Empty, String.Empty, MyIpaddress, printerContact, printerType, printerFirmware)
            Catch ex22 As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex22.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex1 As SnmpException
            ' Same SNMP failure block as in CollectPrinterData3, including the target IP.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82391955))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + MyIpaddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex1.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

End Class
