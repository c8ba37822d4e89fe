' Polls one printer over SNMP with a single batched Get of 29 objects, then turns the reply into
' page-counter report lines, per-supply detail lines with saved supply levels, and finally an XML
' record and an inventory row. Every value is read back by its position in the request, so the
' order of the VbList additions fixes the meaning of each index used later. Results go into
' class-level state (_reportLines, _detailLines, _errorLog, Alertas, Eventos) that this method and
' its helpers share. The counter, supply and save stages each catch their own failures, log them,
' call GravaLogError and let the poll continue. An SnmpException outside those stages ends the
' poll at the outer handler.
Imports System.Data.OleDb
Imports System.Text
Imports System.DateTime
Imports System.Math
Imports SnmpSharpNet
Imports System.Security.Cryptography


Partial Public Class GetData

#Region "PollPrinter41"

    ''' <summary>
    ''' Device identity for every output line comes from _deviceName and _deviceSerial in class
    ''' state, not from the parameters, so they must already describe this printer when the method
    ''' is called. Printer_IP_Address, Community and Ver set up the batched request here. They are
    ''' also passed again to QueryValueInt, the two alert readers and WriteXMLData, so each of those
    ''' talks to the same agent with the same credentials.
    ''' </summary>
    Private Sub PollPrinter41(ByVal Printer_IP_Address As String, ByVal Community As String, ByVal Ver As String, ByVal WriteToDatabase As Boolean)

        Try

            Dim vRequest As Object
            Dim Result_Request As SnmpSharpNet.Pdu

            Dim Printer_Model As String
            Dim DateLog As String
            Dim Printer_Toner_Model As String
            Dim Toner_Level As Integer

            Dim Printer_Toner_Manufacturer As String
            Dim Printer_Toner_Warehouse As String
            Dim Printer_Toner_Type As String
            Dim Printer_Toner_Description As String

            Dim Page_Count As Integer

            Dim snmp_Response_Hex As String
            Dim snmp_Response_Plain_Text As String
            Dim Printer_Status As String
            Dim DateLogGetInfo As String
            Dim Page_Count_Mono As Integer
            Dim snmp_Response_Plain_Text_3 As String

            Dim Param As AgentParameters

            Dim Page_Count_Test As Integer
            Dim Page_Count_Test_Part As Integer
            Dim Page_Count_Adf As Integer
            Dim Page_Count_Adf_Part As Integer
            Dim Page_Count_Proc_Color As Integer
            Dim Page_Count_Proc_Mono As Integer

            ' The community string becomes the OctetString credential inside AgentParameters. Its
            ' protocol version is set by the Select Case below.
            Dim SnmpAgent As OctetString = New OctetString(Community)
            Param = New AgentParameters(SnmpAgent)

            ' Both values come from resources rather than from the device, and are passed
            ' unchanged to SaveInventoryReport at the end.
            Dim InstallDateSnmp As String = ResourceStrings.GetString(82443000)
            Dim ManutenSnmp As String = ResourceStrings.GetString(82437233)

            ' Both timestamps are taken once, so every line written in this poll shares the same
            ' time. DateLog goes into report lines, detail lines, WriteXMLData and
            ' SaveInventoryReport. DateLogGetInfo, in its own format, is used only for
            ' SaveSupplyLevel. Error entries take a fresh time instead.
            DateLog = Format(Date.Now, ResourceStrings.GetString(82439080))
            DateLogGetInfo = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Clearing at the start means the two lists hold only this printer's lines afterwards.
            ' Anything a caller left from an earlier poll is discarded, so it must be consumed
            ' before the next call.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Ver is upper-cased and trimmed before matching, so letter case and surrounding
            ' spaces in the caller's value don't matter. Each branch pairs the AgentParameters
            ' version with the packet class of the same version.
            Select Case Ver.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    Param.Version = SnmpVersion.Ver1
                    vRequest = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    Param.Version = SnmpVersion.Ver2
                    vRequest = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    Param.Version = SnmpVersion.Ver3
                    vRequest = New SnmpV3Packet
            End Select

            Dim IpAddress_Printer As IpAddress = New IpAddress(Printer_IP_Address)

            ' Port 161 is the standard SNMP agent port. The next two arguments are the reply
            ' timeout in milliseconds and the retry count, so an unresponsive printer holds this
            ' call until those are used up.
            Dim target As UdpTarget = New UdpTarget(CType(IpAddress_Printer, System.Net.IPAddress), 161, 2000, 1)

            ' One Get PDU carries every object, so the device is read in a single round trip. The
            ' position of each Add below is the index later passed to the late-bound reader.
            Result_Request = New Pdu(PduType.Get)

            ' The indices read below are 0 (snmp_Response_Hex), 1, 2 and 5 (inventory text), 3
            ' (status code), 4 (model), 6 and 7 (hex text), and 8 to 16 (counters). Entries 17 and
            ' 18 are not read back from this reply. Entries 19 to 28 are five model/level pairs
            ' for the supplies. Inserting or removing an entry shifts every later index.
            Result_Request.VbList.Add(ResourceStrings.GetString(82412720))
            Result_Request.VbList.Add(ResourceStrings.GetString(82347510))
            Result_Request.VbList.Add(ResourceStrings.GetString(82439209))
            Result_Request.VbList.Add(ResourceStrings.GetString(82436139))
            Result_Request.VbList.Add(ResourceStrings.GetString(82346057))
            Result_Request.VbList.Add(ResourceStrings.GetString(82346028))
            Result_Request.VbList.Add(ResourceStrings.GetString(82397990))
            Result_Request.VbList.Add(ResourceStrings.GetString(82398015))
            Result_Request.VbList.Add(ResourceStrings.GetString(82439498))
            Result_Request.VbList.Add(ResourceStrings.GetString(82352634))
            Result_Request.VbList.Add(ResourceStrings.GetString(82352596))
            Result_Request.VbList.Add(ResourceStrings.GetString(82352558))
            Result_Request.VbList.Add(ResourceStrings.GetString(82352558))
            Result_Request.VbList.Add(ResourceStrings.GetString(82346689))
            Result_Request.VbList.Add(ResourceStrings.GetString(82347246))
            Result_Request.VbList.Add(ResourceStrings.GetString(82352660))
            Result_Request.VbList.Add(ResourceStrings.GetString(82352505))
            Result_Request.VbList.Add(ResourceStrings.GetString(82353134))
            Result_Request.VbList.Add(ResourceStrings.GetString(82353080))
            Result_Request.VbList.Add(ResourceStrings.GetString(82439468))
            Result_Request.VbList.Add(ResourceStrings.GetString(82346378))
            Result_Request.VbList.Add(ResourceStrings.GetString(82439774))
            Result_Request.VbList.Add(ResourceStrings.GetString(82353042))
            Result_Request.VbList.Add(ResourceStrings.GetString(82398913))
            Result_Request.VbList.Add(ResourceStrings.GetString(82353005))
            Result_Request.VbList.Add(ResourceStrings.GetString(82398882))
            Result_Request.VbList.Add(ResourceStrings.GetString(82352964))
            Result_Request.VbList.Add(ResourceStrings.GetString(82439879))
            Result_Request.VbList.Add(ResourceStrings.GetString(82439805))

            ' The Finally closes the UDP target whether or not the request succeeds. A failure
            ' still propagates to the outer handler, which catches only SnmpException. On success,
            ' vRequest is replaced by the reply, so from here on it holds the response and not the
            ' packet created above.
            Try
                vRequest = target.Request(Result_Request, Param)
            Finally
                target.Close()
            End Try

            ' Every read is a late-bound chain of three property gets on the reply. The middle get
            ' is indexed by the request position (0 here), and the last one's value is converted
            ' with ToString. Any exception from such a chain outside the stage Try blocks is
            ' handled only if it is an SnmpException.
            snmp_Response_Hex = CallByName(CallByName(CallByName(vRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Unlike its neighbours, this is a fixed resource string and not a value from the
            ' device. It is passed to every save call alongside snmp_Response_Hex.
            snmp_Response_Plain_Text = ResourceStrings.GetString(82433409)

            Dim snmp_Response_Plain_Text_1 As String = CallByName(CallByName(CallByName(vRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Dim snmp_Response_Plain_Text_2 As String = CallByName(CallByName(CallByName(vRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Assigned first so that a status code matching none of the five cases below leaves
            ' String.Empty rather than Nothing for SaveInventoryReport.
            Printer_Status = String.Empty

            ' The index-3 value is compared as text against five resource codes. Each code maps to
            ' its own resource label, and the first match wins.
            snmp_Response_Plain_Text_3 = CallByName(CallByName(CallByName(vRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Select Case snmp_Response_Plain_Text_3
                Case ResourceStrings.GetString(82437027)
                    Printer_Status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Printer_Status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Printer_Status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Printer_Status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Printer_Status = ResourceStrings.GetString(82436943)
            End Select

            ' The model string is embedded in every report and detail line and passed to every
            ' save and event call, so it is read before any of them.
            Printer_Model = CallByName(CallByName(CallByName(vRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Dim snmp_Response_Plain_Text_5 As String = CallByName(CallByName(CallByName(vRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Indices 6 and 7 have every occurrence of a resource string removed before
            ' HexToString converts them. The inventory therefore receives converted text rather
            ' than the raw value.
            Dim snmp_Response_Plain_Text_8 As String = HexToString(CallByName(CallByName(CallByName(vRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim snmp_Response_Plain_Text_9 As String = HexToString(CallByName(CallByName(CallByName(vRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Read outside the counter stage. CInt turns numeric text such as "12345" into 12345,
            ' but throws on non-numeric text or on values above 2,147,483,647. Such an exception
            ' is not an SnmpException, so it leaves this method unhandled.
            Page_Count_Mono = CInt(CallByName(CallByName(CallByName(vRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' Report lines share one layout: name, serial, DateLog and model, joined by the same
            ' resource string. A metric-specific resource label follows directly, then the value.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DateLog + ResourceStrings.GetString(82438990) + Printer_Model + ResourceStrings.GetString(82436922) + CStr(Page_Count_Mono))

            ' Counter stage. A failing read or conversion skips the rest of this block but keeps
            ' the lines already added. The error is logged and the poll continues with the
            ' supplies.
            Try

                Dim snmp_Response_Integer As Integer = CInt(CallByName(CallByName(CallByName(vRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DateLog + ResourceStrings.GetString(82438990) + Printer_Model + ResourceStrings.GetString(82443894) + CStr(snmp_Response_Integer))

                ' Page_Count is first assigned here. If a read earlier in this block fails, it
                ' keeps the Integer default of 0, and the cyan, magenta and yellow supply entries
                ' below then carry 0.
                Page_Count = CInt(CallByName(CallByName(CallByName(vRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DateLog + ResourceStrings.GetString(82438990) + Printer_Model + ResourceStrings.GetString(82443870) + CStr(Page_Count))

                Page_Count_Test = CInt(CallByName(CallByName(CallByName(vRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DateLog + ResourceStrings.GetString(82438990) + Printer_Model + ResourceStrings.GetString(82437526) + CStr(Page_Count_Test))

                Page_Count_Test_Part = CInt(CallByName(CallByName(CallByName(vRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DateLog + ResourceStrings.GetString(82438990) + Printer_Model + ResourceStrings.GetString(82407848) + CStr(Page_Count_Test_Part))

                ' The derived count is total minus part; for example, 1500 test pages with 200
                ' part pages gives 1300. No lower bound is applied, so a part larger than the
                ' total yields a negative value.
                Dim Page_Count_Test_Cor As Integer = Page_Count_Test - Page_Count_Test_Part
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DateLog + ResourceStrings.GetString(82438990) + Printer_Model + ResourceStrings.GetString(82407824) + CStr(Page_Count_Test_Cor))

                Page_Count_Adf = CInt(CallByName(CallByName(CallByName(vRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DateLog + ResourceStrings.GetString(82438990) + Printer_Model + ResourceStrings.GetString(82437538) + CStr(Page_Count_Adf))

                Page_Count_Adf_Part = CInt(CallByName(CallByName(CallByName(vRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DateLog + ResourceStrings.GetString(82438990) + Printer_Model + ResourceStrings.GetString(82407803) + CStr(Page_Count_Adf_Part))

                ' The same subtraction is applied to the ADF pair; for example, 900 - 150 = 750.
                Dim Page_Count_Adf_Cor As Integer = Page_Count_Adf - Page_Count_Adf_Part
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DateLog + ResourceStrings.GetString(82438990) + Printer_Model + ResourceStrings.GetString(82352927) + CStr(Page_Count_Adf_Cor))

                Dim Page_Count_Fax As Integer = CInt(CallByName(CallByName(CallByName(vRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DateLog + ResourceStrings.GetString(82438990) + Printer_Model + ResourceStrings.GetString(82380239) + CStr(Page_Count_Fax))

                Dim Page_Count_Fax_Received As Integer = CInt(CallByName(CallByName(CallByName(vRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DateLog + ResourceStrings.GetString(82438990) + Printer_Model + ResourceStrings.GetString(82390642) + CStr(Page_Count_Fax_Received))

                ' These two counters come from separate QueryValueInt calls on the same address,
                ' community and version. They use the same resource keys as request entries 18 and
                ' 17, which are never read from the batched reply.
                Page_Count_Proc_Color = QueryValueInt(Printer_IP_Address, Community, Ver, ResourceStrings.GetString(82353080))
                Page_Count_Proc_Mono = QueryValueInt(Printer_IP_Address, Community, Ver, ResourceStrings.GetString(82353134))

                ' The total is a plain sum; for example, 800 mono plus 300 colour gives 1100. Its
                ' line is added before the separate mono and colour lines.
                Dim Page_Count_Proc_Total As Integer = Page_Count_Proc_Mono + Page_Count_Proc_Color
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DateLog + ResourceStrings.GetString(82438990) + Printer_Model + ResourceStrings.GetString(82437485) + CStr(Page_Count_Proc_Total))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DateLog + ResourceStrings.GetString(82438990) + Printer_Model + ResourceStrings.GetString(82347720) + CStr(Page_Count_Proc_Mono))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DateLog + ResourceStrings.GetString(82438990) + Printer_Model + ResourceStrings.GetString(82347696) + CStr(Page_Count_Proc_Color))

            Catch CatchErrorData As Exception

                ' Each error entry is bracketed by the same resource marker line. The lines
                ' between carry a fresh timestamp in DateLog's format, a stage label, the address
                ' and the exception message.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82353401))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + Printer_IP_Address)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + CatchErrorData.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                ' Called once per failed stage, right after that stage's entries are added to
                ' _errorLog.
                GravaLogError()

            End Try

            ' Supply stage. Five model/level pairs are read from indices 19 to 28 in a fixed
            ' order. A failure skips the remaining supplies, but those already added to
            ' _detailLines and passed to SaveSupplyLevel stay recorded.
            Try

                ' Manufacturer and warehouse are always empty in this method. The type and colour
                ' labels come from _dh, not from the device, so only the supply model and level
                ' vary per printer.
                Printer_Toner_Model = CallByName(CallByName(CallByName(vRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Printer_Toner_Manufacturer = String.Empty
                Printer_Toner_Warehouse = String.Empty
                Printer_Toner_Type = _dh.Toner
                Toner_Level = CInt(CallByName(CallByName(CallByName(vRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 20), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                Printer_Toner_Description = _dh.Color_Black

                ' Detail lines use one joining string throughout: name, serial, DateLog, model,
                ' page count, supply model, manufacturer, warehouse, type, level and description.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DateLog + ResourceStrings.GetString(82438990) + Printer_Model + ResourceStrings.GetString(82438990) + CStr(Page_Count_Mono) + ResourceStrings.GetString(82438990) + Printer_Toner_Model + ResourceStrings.GetString(82438990) + Printer_Toner_Manufacturer + ResourceStrings.GetString(82438990) + Printer_Toner_Warehouse + ResourceStrings.GetString(82438990) + Printer_Toner_Type + ResourceStrings.GetString(82438990) + CStr(Toner_Level) + ResourceStrings.GetString(82438990) + Printer_Toner_Description)
                ' Each supply is saved right after its detail line. The save receives
                ' DateLogGetInfo, both response fields, the model, the _dh type and colour, the
                ' supply model, a page count, _dh.Spl_Serial_Doc as text, and the level. The black
                ' entry carries Page_Count_Mono in both the line and the save.
                SaveSupplyLevel(_deviceName, _deviceSerial, DateLogGetInfo, snmp_Response_Hex, snmp_Response_Plain_Text, Printer_Model, _dh.Toner, _dh.Color_Black, Printer_Toner_Model, Page_Count_Mono, CStr(_dh.Spl_Serial_Doc), Toner_Level)

                Printer_Toner_Model = CallByName(CallByName(CallByName(vRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 21), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Printer_Toner_Manufacturer = String.Empty
                Printer_Toner_Warehouse = String.Empty
                Printer_Toner_Type = _dh.Toner
                Toner_Level = CInt(CallByName(CallByName(CallByName(vRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 22), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                Printer_Toner_Description = _dh.Color_Cyan

                ' The cyan, magenta and yellow entries carry Page_Count rather than
                ' Page_Count_Mono, in both the detail line and the save.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DateLog + ResourceStrings.GetString(82438990) + Printer_Model + ResourceStrings.GetString(82438990) + CStr(Page_Count) + ResourceStrings.GetString(82438990) + Printer_Toner_Model + ResourceStrings.GetString(82438990) + Printer_Toner_Manufacturer + ResourceStrings.GetString(82438990) + Printer_Toner_Warehouse + ResourceStrings.GetString(82438990) + Printer_Toner_Type + ResourceStrings.GetString(82438990) + CStr(Toner_Level) + ResourceStrings.GetString(82438990) + Printer_Toner_Description)
                SaveSupplyLevel(_deviceName, _deviceSerial, DateLogGetInfo, snmp_Response_Hex, snmp_Response_Plain_Text, Printer_Model, _dh.Toner, _dh.Color_Cyan, Printer_Toner_Model, Page_Count, CStr(_dh.Spl_Serial_Doc), Toner_Level)

                Printer_Toner_Model = CallByName(CallByName(CallByName(vRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 23), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Printer_Toner_Manufacturer = String.Empty
                Printer_Toner_Warehouse = String.Empty
                Printer_Toner_Type = _dh.Toner
                Toner_Level = CInt(CallByName(CallByName(CallByName(vRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 24), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                Printer_Toner_Description = _dh.Color_Magenta

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DateLog + ResourceStrings.GetString(82438990) + Printer_Model + ResourceStrings.GetString(82438990) + CStr(Page_Count) + ResourceStrings.GetString(82438990) + Printer_Toner_Model + ResourceStrings.GetString(82438990) + Printer_Toner_Manufacturer + ResourceStrings.GetString(82438990) + Printer_Toner_Warehouse + ResourceStrings.GetString(82438990) + Printer_Toner_Type + ResourceStrings.GetString(82438990) + CStr(Toner_Level) + ResourceStrings.GetString(82438990) + Printer_Toner_Description)
                SaveSupplyLevel(_deviceName, _deviceSerial, DateLogGetInfo, snmp_Response_Hex, snmp_Response_Plain_Text, Printer_Model, _dh.Toner, _dh.Color_Magenta, Printer_Toner_Model, Page_Count, CStr(_dh.Spl_Serial_Doc), Toner_Level)

                Printer_Toner_Model = CallByName(CallByName(CallByName(vRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 25), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Printer_Toner_Manufacturer = String.Empty
                Printer_Toner_Warehouse = String.Empty
                Printer_Toner_Type = _dh.Toner
                Toner_Level = CInt(CallByName(CallByName(CallByName(vRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 26), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                Printer_Toner_Description = _dh.Color_Yellow

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DateLog + ResourceStrings.GetString(82438990) + Printer_Model + ResourceStrings.GetString(82438990) + CStr(Page_Count) + ResourceStrings.GetString(82438990) + Printer_Toner_Model + ResourceStrings.GetString(82438990) + Printer_Toner_Manufacturer + ResourceStrings.GetString(82438990) + Printer_Toner_Warehouse + ResourceStrings.GetString(82438990) + Printer_Toner_Type + ResourceStrings.GetString(82438990) + CStr(Toner_Level) + ResourceStrings.GetString(82438990) + Printer_Toner_Description)
                SaveSupplyLevel(_deviceName, _deviceSerial, DateLogGetInfo, snmp_Response_Hex, snmp_Response_Plain_Text, Printer_Model, _dh.Toner, _dh.Color_Yellow, Printer_Toner_Model, Page_Count, CStr(_dh.Spl_Serial_Doc), Toner_Level)

                Printer_Toner_Model = CallByName(CallByName(CallByName(vRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 27), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Printer_Toner_Manufacturer = String.Empty
                Printer_Toner_Warehouse = String.Empty
                ' The last pair is typed _dh.Waste_Toner rather than _dh.Toner, with _dh.Color_Na
                ' as its colour.
                Printer_Toner_Type = _dh.Waste_Toner
                Toner_Level = CInt(CallByName(CallByName(CallByName(vRequest, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 28), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                Printer_Toner_Description = _dh.Color_Na

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DateLog + ResourceStrings.GetString(82438990) + Printer_Model + ResourceStrings.GetString(82438990) + CStr(Page_Count) + ResourceStrings.GetString(82438990) + Printer_Toner_Model + ResourceStrings.GetString(82438990) + Printer_Toner_Manufacturer + ResourceStrings.GetString(82438990) + Printer_Toner_Warehouse + ResourceStrings.GetString(82438990) + Printer_Toner_Type + ResourceStrings.GetString(82438990) + CStr(Toner_Level) + ResourceStrings.GetString(82438990) + Printer_Toner_Description)
                SaveSupplyLevel(_deviceName, _deviceSerial, DateLogGetInfo, snmp_Response_Hex, snmp_Response_Plain_Text, Printer_Model, _dh.Waste_Toner, _dh.Color_Na, Printer_Toner_Model, Page_Count_Mono, CStr(_dh.Spl_Serial_Doc), Toner_Level)

            Catch CatchErrorToner As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82352806))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + Printer_IP_Address)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + CatchErrorToner.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

            ' Both alert reads run after the counters and supplies, outside any stage Try. Only an
            ' SnmpException from them is handled, by the outer Catch.
            Alertas = GetDeviceAlerts(Printer_IP_Address, Community, Ver)

            ' The event reader also receives the model, the device identity and Page_Count_Mono.
            ' Its result is kept in the class-level Eventos.
            Eventos = _deviceEvents.GetDeviceAlerts(Printer_IP_Address, Community, Ver, Printer_Model, _deviceName, _deviceSerial, Page_Count_Mono)

            Try

                ' The XML record is written before the inventory row. If writing the XML throws,
                ' SaveInventoryReport is skipped for this poll.
                WriteXMLData(Printer_IP_Address, Community, Ver, snmp_Response_Plain_Text, snmp_Response_Hex, Printer_Model, DateLog)

                SaveInventoryReport(_deviceName, _deviceSerial, DateLog, snmp_Response_Plain_Text, snmp_Response_Hex, Printer_Model, snmp_Response_Plain_Text_5, snmp_Response_Plain_Text_2, Printer_Status, snmp_Response_Plain_Text_8, snmp_Response_Plain_Text_9, Printer_IP_Address, snmp_Response_Plain_Text_1, InstallDateSnmp, ManutenSnmp)

            Catch Ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Unlike the other stages, this entry records the stage label and message but not
                ' the printer address.
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + Ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch ex As SnmpSharpNet.SnmpException

            ' This handler catches SnmpException raised outside the stage blocks, such as by the
            ' request, the reads before the counter stage or the alert reads. The poll stops here,
            ' and nothing after the failing step is written or saved.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82352734))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + Printer_IP_Address)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub

#End Region

End Class 'GetData
