' Polls one printer over SNMP with a single Get request for nineteen values, then turns the
' answers into report lines, per-supply detail lines and stored records. PollPrinter21 clears the
' shared _reportLines and _detailLines, sends the request, and reads each answer by its position
' in the response, so the order in which OIDs are added fixes the meaning of every index read
' afterwards. Eight pairs of counters are then fetched with separate QueryValueInt calls and
' written with their differences, four supplies go through SaveSupplyLevel, and finally alerts,
' events, XML data and the inventory report are produced. Each of those later stages has its own
' Try, so a failure in one does not stop the next, while an SnmpException raised outside them,
' such as from the main request, is logged by the outer handler and ends the method.
Imports System
Imports System.IO.Ports
Imports System.Data
Imports System.Collections
Imports Microsoft.VisualBasic
Imports System.Management

Imports TorneRo.Resources.Library

Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Gathers every value for one device in a fixed order: main request, page counters, counter
    ''' pairs, supplies, alerts and events, then XML and inventory. Only SnmpException is caught at
    ''' this level, so other exceptions raised outside the inner Try blocks, such as
    ''' InvalidCastException from the CInt page counts, propagate to the caller with no log entry
    ''' written here.
    ''' </summary>
    Private Sub PollPrinter21(ByVal IP As String, ByVal Community As String, ByVal Version As String, ByVal SNMPV3 As Boolean)

        Try

            Dim szDeviceSerial As String
            Dim szSysDate As String
            Dim oResponse As Object = Nothing
            Dim PDU As SnmpSharpNet.Pdu

            ' The supply variables are reused for each of the four colours below and are reset at
            ' the start of the supply block.
            Dim szCartData As String
            Dim iCartLevel As Integer
            Dim szSupplyDoc As String
            Dim szSupplyInfo As String
            Dim szSupplyColor As String

            Dim iTotalPages As Integer

            Dim szDeviceHostname As String
            Dim szDeviceModel As String
            Dim szDeviceStatus As String

            Dim AgentParams As AgentParameters
            Dim szSysTime As String
            Dim iColorPages As Integer
            Dim szSupplyType As String

            ' The community string becomes the agent credentials; the protocol version is set on
            ' AgentParams only by the Select Case below.
            Dim CommunityString As OctetString = New OctetString(Community)
            AgentParams = New AgentParameters(CommunityString)

            ' The print head and controller part number are fixed resource values, passed on
            ' unchanged to SaveInventoryReport.
            Dim szPrintHead As String = ResourceStrings.GetString(82443000)
            Dim szControllerPartNumber As String = ResourceStrings.GetString(82437233)

            ' szSysDate goes into the report and detail lines, the XML and SQLite. szSysTime is
            ' used only by SaveSupplyLevel.
            szSysDate = Format(Date.Now, ResourceStrings.GetString(82439080))
            szSysTime = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Both lists are class-level and are filled only for the device being polled now, so
            ' clearing them first keeps lines from an earlier printer out of this one's output.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Version is upper-cased and trimmed before comparison, so values that differ only in
            ' case or surrounding spaces reach the same branch, provided the resource strings
            ' being compared are themselves upper case.
            Select Case Version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    AgentParams.Version = SnmpVersion.Ver1
                    oResponse = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    AgentParams.Version = SnmpVersion.Ver2
                    oResponse = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    AgentParams.Version = SnmpVersion.Ver3
                    oResponse = New SnmpV3Packet
            End Select

            Dim Address As IpAddress = New IpAddress(IP)
            ' Arguments are target address, SNMP port 161, a 2000 ms timeout and 1 retry, so an
            ' unreachable printer costs a few seconds before Request gives up.
            Dim Peer As UdpTarget = New UdpTarget(Address, 161, 2000, 1)
            ' Criar pacote PDU SNMP
            PDU = New SnmpSharpNet.Pdu(PduType.Get)

            ' The nineteen OIDs added here, in this order, become positions 0 through 18 of the
            ' response. Every read below uses those positions: 0 to 10 are device values and
            ' counters, and 11 to 18 are four pairs of supply data and level. Inserting or
            ' removing an OID shifts every later index.
            PDU.VbList.Add(ResourceStrings.GetString(82386066))
            PDU.VbList.Add(ResourceStrings.GetString(82439233))
            PDU.VbList.Add(ResourceStrings.GetString(82439209))
            PDU.VbList.Add(ResourceStrings.GetString(82436139))
            PDU.VbList.Add(ResourceStrings.GetString(82331539))
            PDU.VbList.Add(ResourceStrings.GetString(82337553))
            PDU.VbList.Add(ResourceStrings.GetString(82397990))
            PDU.VbList.Add(ResourceStrings.GetString(82398015))
            PDU.VbList.Add(ResourceStrings.GetString(82439498))
            PDU.VbList.Add(ResourceStrings.GetString(82331421))
            PDU.VbList.Add(ResourceStrings.GetString(82335991))
            PDU.VbList.Add(ResourceStrings.GetString(82442369))
            PDU.VbList.Add(ResourceStrings.GetString(82442309))
            PDU.VbList.Add(ResourceStrings.GetString(82442279))
            PDU.VbList.Add(ResourceStrings.GetString(82442715))
            PDU.VbList.Add(ResourceStrings.GetString(82437954))
            PDU.VbList.Add(ResourceStrings.GetString(82437894))
            PDU.VbList.Add(ResourceStrings.GetString(82442932))
            PDU.VbList.Add(ResourceStrings.GetString(82442856))

            Try
                ' Close runs in Finally so the UDP socket is released even when Request throws.
                ' The exception still propagates and, if it is an SnmpException, reaches the outer
                ' handler, so nothing further is written for this device.
                oResponse = Peer.Request(PDU, AgentParams)
            Finally
                Peer.Close()
            End Try

            ' Each value is read through three late-bound property lookups: the response, then an
            ' indexed lookup with the position given here (0 for this one), then the value's text.
            ' Because CallByName resolves names at run time, a wrong resource name only fails when
            ' this line executes.
            szDeviceHostname = CallByName(CallByName(CallByName(oResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' The model is taken from a fixed resource string, not from the device, so every
            ' printer polled by this method reports the same model.
            szDeviceModel = ResourceStrings.GetString(82433320)
            Dim szDeviceFirmware As String = CallByName(CallByName(CallByName(oResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' The page count is kept as text for SaveInventoryReport. iTotalPages is read separately
            ' from position 8.
            Dim szDevicePageCount As String = CallByName(CallByName(CallByName(oResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Starting from an empty string means a status value that matches none of the five
            ' cases below is passed on as empty to SaveInventoryReport rather than as the raw
            ' device value.
            szDeviceStatus = String.Empty
            ' The raw status at position 3 is translated to one of five resource texts. Only an
            ' exact string match selects a case, with no trimming or case folding.
            Select Case CallByName(CallByName(CallByName(oResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Case ResourceStrings.GetString(82437027)
                    szDeviceStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    szDeviceStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    szDeviceStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    szDeviceStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    szDeviceStatus = ResourceStrings.GetString(82436943)
            End Select

            ' The serial read from the device at position 4 differs from the _deviceSerial field.
            ' Both appear in every report and detail line, the field second and this value fourth.
            szDeviceSerial = CallByName(CallByName(CallByName(oResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim szDeviceType As String = CallByName(CallByName(CallByName(oResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Positions 6 and 7 have every occurrence of one resource string removed before
            ' HexToString converts them, so the removed text never reaches the converter.
            Dim szDeviceEngineMode As String = HexToString(CallByName(CallByName(CallByName(oResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim szDeviceIntValue As String = HexToString(CallByName(CallByName(CallByName(oResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Positions 8 to 10 must parse as whole numbers: CInt throws InvalidCastException on
            ' non-numeric text. That exception is outside every inner handler and is not an
            ' SnmpException, so it leaves the method before any counter, supply or inventory
            ' output.
            iTotalPages = CInt(CallByName(CallByName(CallByName(oResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim iMonoPages As Integer = CInt(CallByName(CallByName(CallByName(oResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            iColorPages = CInt(CallByName(CallByName(CallByName(oResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' Each report line has the form name, sep, field serial, sep, date, sep, device
            ' serial, label, value. The 82438990 string is the separator, and the label resource
            ' ahead of the number differs per line. The three lines here carry total, mono and
            ' colour pages.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & szSysDate & ResourceStrings.GetString(82438990) & szDeviceSerial & ResourceStrings.GetString(82436922) & iTotalPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & szSysDate & ResourceStrings.GetString(82438990) & szDeviceSerial & ResourceStrings.GetString(82443894) & iMonoPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & szSysDate & ResourceStrings.GetString(82438990) & szDeviceSerial & ResourceStrings.GetString(82443870) & iColorPages)

            Try
                ' Each of the eight pairs queries two counters and reports A, A minus B and B. For
                ' example, A = 1500 and B = 1200 give a difference of 300; if B exceeds A the
                ' difference is negative. Every query is a separate request through QueryValueInt,
                ' not part of the main PDU.
                Dim iCountA1 As Integer = QueryValueInt(IP, Community, Version, ResourceStrings.GetString(82336593))
                Dim iCountB1 As Integer = QueryValueInt(IP, Community, Version, ResourceStrings.GetString(82336552))
                Dim iDiff1 As Integer = iCountA1 - iCountB1
                Dim iCountA2 As Integer = QueryValueInt(IP, Community, Version, ResourceStrings.GetString(82336515))
                Dim iCountB2 As Integer = QueryValueInt(IP, Community, Version, ResourceStrings.GetString(82336986))
                Dim iDiff2 As Integer = iCountA2 - iCountB2
                Dim iCountA3 As Integer = QueryValueInt(IP, Community, Version, ResourceStrings.GetString(82336949))
                Dim iCountB3 As Integer = QueryValueInt(IP, Community, Version, ResourceStrings.GetString(82336908))
                Dim iDiff3 As Integer = iCountA3 - iCountB3
                Dim iCountA4 As Integer = QueryValueInt(IP, Community, Version, ResourceStrings.GetString(82336871))
                Dim iCountB4 As Integer = QueryValueInt(IP, Community, Version, ResourceStrings.GetString(82336830))
                Dim iDiff4 As Integer = iCountA4 - iCountB4
                ' All sixteen queries run before the first Add, so a failing query leaves none of
                ' the 24 counter lines in _reportLines. A subtraction that exceeds the Integer
                ' range raises OverflowException, which ends the block the same way.
                Dim iCountA5 As Integer = QueryValueInt(IP, Community, Version, ResourceStrings.GetString(82336777))
                Dim iCountB5 As Integer = QueryValueInt(IP, Community, Version, ResourceStrings.GetString(82337248))
                Dim iDiff5 As Integer = iCountA5 - iCountB5
                Dim iCountA6 As Integer = QueryValueInt(IP, Community, Version, ResourceStrings.GetString(82337211))
                Dim iCountB6 As Integer = QueryValueInt(IP, Community, Version, ResourceStrings.GetString(82337170))
                Dim iDiff6 As Integer = iCountA6 - iCountB6
                Dim iCountA7 As Integer = QueryValueInt(IP, Community, Version, ResourceStrings.GetString(82337133))
                Dim iCountB7 As Integer = QueryValueInt(IP, Community, Version, ResourceStrings.GetString(82337092))
                Dim iDiff7 As Integer = iCountA7 - iCountB7
                Dim iCountA8 As Integer = QueryValueInt(IP, Community, Version, ResourceStrings.GetString(82337055))
                Dim iCountB8 As Integer = QueryValueInt(IP, Community, Version, ResourceStrings.GetString(82337526))
                Dim iDiff8 As Integer = iCountA8 - iCountB8

                ' Lines are added in A, difference, B order for each pair; the label resources
                ' change per line, so the position of a value within the list does not identify it
                ' on its own.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & szSysDate & ResourceStrings.GetString(82438990) & szDeviceSerial & ResourceStrings.GetString(82380239) & iCountA1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & szSysDate & ResourceStrings.GetString(82438990) & szDeviceSerial & ResourceStrings.GetString(82380222) & iDiff1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & szSysDate & ResourceStrings.GetString(82438990) & szDeviceSerial & ResourceStrings.GetString(82380196) & iCountB1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & szSysDate & ResourceStrings.GetString(82438990) & szDeviceSerial & ResourceStrings.GetString(82379870) & iCountA2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & szSysDate & ResourceStrings.GetString(82438990) & szDeviceSerial & ResourceStrings.GetString(82380173) & iDiff2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & szSysDate & ResourceStrings.GetString(82438990) & szDeviceSerial & ResourceStrings.GetString(82380147) & iCountB2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & szSysDate & ResourceStrings.GetString(82438990) & szDeviceSerial & ResourceStrings.GetString(82392937) & iCountA3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & szSysDate & ResourceStrings.GetString(82438990) & szDeviceSerial & ResourceStrings.GetString(82330673) & iDiff3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & szSysDate & ResourceStrings.GetString(82438990) & szDeviceSerial & ResourceStrings.GetString(82330663) & iCountB3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & szSysDate & ResourceStrings.GetString(82438990) & szDeviceSerial & ResourceStrings.GetString(82337453) & iCountA4)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & szSysDate & ResourceStrings.GetString(82438990) & szDeviceSerial & ResourceStrings.GetString(82337413) & iDiff4)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & szSysDate & ResourceStrings.GetString(82438990) & szDeviceSerial & ResourceStrings.GetString(82337436) & iCountB4)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & szSysDate & ResourceStrings.GetString(82438990) & szDeviceSerial & ResourceStrings.GetString(82349351) & iCountA5)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & szSysDate & ResourceStrings.GetString(82438990) & szDeviceSerial & ResourceStrings.GetString(82330775) & iDiff5)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & szSysDate & ResourceStrings.GetString(82438990) & szDeviceSerial & ResourceStrings.GetString(82330749) & iCountB5)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & szSysDate & ResourceStrings.GetString(82438990) & szDeviceSerial & ResourceStrings.GetString(82395569) & iCountA6)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & szSysDate & ResourceStrings.GetString(82438990) & szDeviceSerial & ResourceStrings.GetString(82330722) & iDiff6)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & szSysDate & ResourceStrings.GetString(82438990) & szDeviceSerial & ResourceStrings.GetString(82330696) & iCountB6)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & szSysDate & ResourceStrings.GetString(82438990) & szDeviceSerial & ResourceStrings.GetString(82337387) & iCountA7)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & szSysDate & ResourceStrings.GetString(82438990) & szDeviceSerial & ResourceStrings.GetString(82337343) & iDiff7)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & szSysDate & ResourceStrings.GetString(82438990) & szDeviceSerial & ResourceStrings.GetString(82337360) & iCountB7)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & szSysDate & ResourceStrings.GetString(82438990) & szDeviceSerial & ResourceStrings.GetString(82401323) & iCountA8)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & szSysDate & ResourceStrings.GetString(82438990) & szDeviceSerial & ResourceStrings.GetString(82337285) & iDiff8)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & szSysDate & ResourceStrings.GetString(82438990) & szDeviceSerial & ResourceStrings.GetString(82337307) & iCountB8)
            Catch ex As Exception

            End Try

            ' The four supplies are handled in sequence: black, cyan, magenta, yellow. If a read
            ' fails partway through, the supplies already saved stay written and the rest are
            ' skipped; the error is logged with the printer IP.
            Try
                szCartData = String.Empty
                ' The document serial and supply type come from _dh and are the same for all four
                ' supplies; only the data, level and colour change per colour.
                szSupplyDoc = CStr(_dh.Spl_Serial_Doc)
                szSupplyInfo = String.Empty
                szSupplyType = _dh.Ink_Cartridge
                iCartLevel = 0
                szSupplyColor = String.Empty

                ' The separator string 82438990 is removed from the supply data, so that value
                ' cannot add extra fields when it is joined into the separator-delimited detail
                ' line below.
                szCartData = CallByName(CallByName(CallByName(oResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                ' The level at the next position must be numeric, as with the page counts; CInt
                ' throws otherwise and the catch below takes over, skipping the remaining
                ' supplies.
                iCartLevel = CInt(CallByName(CallByName(CallByName(oResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                szSupplyColor = _dh.Color_Black
                szSupplyInfo = String.Empty
                ' A detail line has eleven fields: name, field serial, date, device serial, total
                ' pages, supply data, document serial, supply info (always empty here), supply
                ' type, level and colour.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & szSysDate & ResourceStrings.GetString(82438990) & szDeviceSerial & ResourceStrings.GetString(82438990) & iTotalPages & ResourceStrings.GetString(82438990) & szCartData & ResourceStrings.GetString(82438990) & szSupplyDoc & ResourceStrings.GetString(82438990) & szSupplyInfo & ResourceStrings.GetString(82438990) & szSupplyType & ResourceStrings.GetString(82438990) & iCartLevel & ResourceStrings.GetString(82438990) & szSupplyColor)
                ' Black is saved with iTotalPages, while cyan, magenta and yellow below pass
                ' iColorPages. The detail line uses iTotalPages for all four colours.
                ' SaveSupplyLevel receives szSysTime instead of szSysDate.
                SaveSupplyLevel(_deviceName, _deviceSerial, szSysTime, szDeviceHostname, szDeviceModel, szDeviceSerial, _dh.Ink_Cartridge, _dh.Color_Black, szCartData, iTotalPages, szSupplyDoc, iCartLevel)

                ' Cyan uses positions 13 and 14, following the pattern of data at an odd position
                ' and level at the next even one.
                szCartData = CallByName(CallByName(CallByName(oResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                iCartLevel = CInt(CallByName(CallByName(CallByName(oResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                szSupplyColor = _dh.Color_Cyan
                szSupplyInfo = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & szSysDate & ResourceStrings.GetString(82438990) & szDeviceSerial & ResourceStrings.GetString(82438990) & iTotalPages & ResourceStrings.GetString(82438990) & szCartData & ResourceStrings.GetString(82438990) & szSupplyDoc & ResourceStrings.GetString(82438990) & szSupplyInfo & ResourceStrings.GetString(82438990) & szSupplyType & ResourceStrings.GetString(82438990) & iCartLevel & ResourceStrings.GetString(82438990) & szSupplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, szSysTime, szDeviceHostname, szDeviceModel, szDeviceSerial, _dh.Ink_Cartridge, _dh.Color_Cyan, szCartData, iColorPages, szSupplyDoc, iCartLevel)

                ' Magenta uses positions 15 and 16.
                szCartData = CallByName(CallByName(CallByName(oResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                iCartLevel = CInt(CallByName(CallByName(CallByName(oResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                szSupplyColor = _dh.Color_Magenta
                szSupplyInfo = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & szSysDate & ResourceStrings.GetString(82438990) & szDeviceSerial & ResourceStrings.GetString(82438990) & iTotalPages & ResourceStrings.GetString(82438990) & szCartData & ResourceStrings.GetString(82438990) & szSupplyDoc & ResourceStrings.GetString(82438990) & szSupplyInfo & ResourceStrings.GetString(82438990) & szSupplyType & ResourceStrings.GetString(82438990) & iCartLevel & ResourceStrings.GetString(82438990) & szSupplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, szSysTime, szDeviceHostname, szDeviceModel, szDeviceSerial, _dh.Ink_Cartridge, _dh.Color_Magenta, szCartData, iColorPages, szSupplyDoc, iCartLevel)

                ' Yellow uses positions 17 and 18, the last two OIDs added to the request.
                szCartData = CallByName(CallByName(CallByName(oResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                iCartLevel = CInt(CallByName(CallByName(CallByName(oResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                szSupplyColor = _dh.Color_Yellow
                szSupplyInfo = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & szSysDate & ResourceStrings.GetString(82438990) & szDeviceSerial & ResourceStrings.GetString(82438990) & iTotalPages & ResourceStrings.GetString(82438990) & szCartData & ResourceStrings.GetString(82438990) & szSupplyDoc & ResourceStrings.GetString(82438990) & szSupplyInfo & ResourceStrings.GetString(82438990) & szSupplyType & ResourceStrings.GetString(82438990) & iCartLevel & ResourceStrings.GetString(82438990) & szSupplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, szSysTime, szDeviceHostname, szDeviceModel, szDeviceSerial, _dh.Ink_Cartridge, _dh.Color_Yellow, szCartData, iColorPages, szSupplyDoc, iCartLevel)

            Catch exs As Exception
                ' Error entries are framed by the same line before and after, and each inner line
                ' starts with the current date in the szSysDate format, then the message text, the
                ' IP and the exception message. GravaLogError is then called to write out the
                ' collected entries.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exs.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alerts are fetched with a separate query after the supplies, whatever happened in
            ' the counter and supply blocks.
            Alertas = GetDeviceAlerts(IP, Community, Version)

            ' Registrar após receber todos os dados referentes a uma impressora
            Eventos = _deviceEvents.GetDeviceAlerts(IP, Community, Version, szDeviceSerial, _deviceName, _deviceSerial, iTotalPages)

            Try
                ' WriteXMLData runs first; if it throws, SaveInventoryReport is skipped for this
                ' device, and the error is logged in the same framed format as the supply errors.
                WriteXMLData(IP, Community, Version, szDeviceModel, szDeviceHostname, szDeviceSerial, szSysDate)
                ' The inventory report takes the text forms of the status, page count, engine mode
                ' and the value from position 7, along with the two fixed resource values read at
                ' the start.
                SaveInventoryReport(_deviceName, _deviceSerial, szSysDate, szDeviceModel, szDeviceHostname, szDeviceSerial, szDeviceType, szDevicePageCount, szDeviceStatus, szDeviceEngineMode, szDeviceIntValue, IP, szDeviceFirmware, szPrintHead, szControllerPartNumber)
            Catch excc As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & excc.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' Reached for SnmpException from the main request, and also from alerts or events,
            ' which have no Try of their own. The log frame matches the inner handlers except for
            ' the message line.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

End Class
