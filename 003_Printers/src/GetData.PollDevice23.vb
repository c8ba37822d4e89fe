' Polls one printer over SNMP with a single GET carrying 21 OIDs, then turns the response into
' report lines, per-colour supply rows, alerts, events, XML and an inventory record. Results are
' read from the response by position, so the order of the VbList.Add calls fixes which index holds
' which value. Two extra counters come from separate QueryValueInt requests. The shared buffers
' _reportLines and _detailLines are cleared first and refilled for this device. Each stage has its
' own handler that writes a framed entry to _errorLog, so a failure in the supply or output stage
' does not stop the stages after it.
Imports TorneRo.Resources.Library
Imports System.Data
Imports System.Data.SqlClient
Imports SnmpSharpNet
Imports System.Management
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading.Thread
Imports System.Timers

Partial Public Class GetData

    ''' <summary>
    ''' Ip and Comunity are passed on unchanged to QueryValueInt, GetDeviceAlerts,
    ''' _deviceEvents.GetDeviceAlerts and WriteXMLData, so all follow-up queries go to the same
    ''' agent with the same community string. Protocol is trimmed and upper-cased before it is
    ''' matched against the version names. The outer handler catches only SnmpException, so any
    ''' other exception raised outside the two inner Try blocks leaves this method and reaches the
    ''' caller.
    ''' </summary>
    Private Sub PollDevice23(ByVal Ip As String, ByVal Comunity As String, ByVal Protocol As String, ByVal Sdk As Boolean)
        Try

            ' -- Definições Iniciais --
            Dim Result As Object
            Dim Req As Pdu
            Dim esthour As String
            Dim Reading As String
            Dim Index_Ink As Integer
            Dim inDate As String
            Dim splSerial As String
            Dim Changed As String
            Dim Color As String
            Dim General_Cycles As Integer
            Dim model As String
            Dim Manufacturer As String
            Dim equipGroup As String
            Dim inTime As String
            Dim Marker_Cycles As Integer
            Dim equipType As String
            Dim Ink_Cartridge As String
            Dim Param As AgentParameters
            Dim Before As Integer
            Dim After As Integer

            Dim TempIP As OctetString
            ' The community string is wrapped as an OctetString because AgentParameters takes its
            ' community in that type.
            TempIP = New OctetString(Comunity)

            Param = New AgentParameters(TempIP)

            ' groupIn and groupMono are not used while polling; they are only handed to
            ' SaveInventoryReport at the end.
            Dim groupIn As String = ResourceStrings.GetString(82443000)
            Dim groupMono As String = ResourceStrings.GetString(82437233)
            ' The date and time are read once here, so every report row, supply row and inventory
            ' record from this poll carries the same timestamp. The error log entries below read
            ' DateTime.Now again instead.
            inDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            inTime = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both buffers are shared fields, so clearing them here keeps lines from an earlier
            ' device out of this poll's output.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The matching case sets Param.Version, which decides the SNMP version that
            ' target.Request uses.
            Select Case Protocol.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    Param.Version = SnmpVersion.Ver1
                    Result = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    Param.Version = SnmpVersion.Ver2
                    Result = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    Param.Version = SnmpVersion.Ver3
                    Result = New SnmpV3Packet
            End Select

            Dim agentAddress As New IpAddress(Ip)
            ' The arguments are the standard SNMP agent port 161, a 2000 ms timeout and one retry,
            ' following the SnmpSharpNet UdpTarget constructor.
            Dim target As New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)

            ' All 21 OIDs go into one GET, so the response arrives in a single round trip with its
            ' varbinds in request order. Indices 0 to 10 hold the identity and counter values, and
            ' 11 to 20 hold one reading/index pair for each of five colours.
            Req = New Pdu(PduType.Get)
            Req.VbList.Add(ResourceStrings.GetString(82386066))
            Req.VbList.Add(ResourceStrings.GetString(82439233))
            Req.VbList.Add(ResourceStrings.GetString(82439209))
            Req.VbList.Add(ResourceStrings.GetString(82436139))
            Req.VbList.Add(ResourceStrings.GetString(82331539))
            Req.VbList.Add(ResourceStrings.GetString(82331496))
            Req.VbList.Add(ResourceStrings.GetString(82397990))
            Req.VbList.Add(ResourceStrings.GetString(82398015))
            Req.VbList.Add(ResourceStrings.GetString(82439498))
            Req.VbList.Add(ResourceStrings.GetString(82331421))
            Req.VbList.Add(ResourceStrings.GetString(82335991))
            Req.VbList.Add(ResourceStrings.GetString(82442369))
            Req.VbList.Add(ResourceStrings.GetString(82442309))
            Req.VbList.Add(ResourceStrings.GetString(82442279))
            Req.VbList.Add(ResourceStrings.GetString(82442715))
            Req.VbList.Add(ResourceStrings.GetString(82437954))
            Req.VbList.Add(ResourceStrings.GetString(82437894))
            Req.VbList.Add(ResourceStrings.GetString(82442932))
            Req.VbList.Add(ResourceStrings.GetString(82442856))
            Req.VbList.Add(ResourceStrings.GetString(82442826))
            Req.VbList.Add(ResourceStrings.GetString(82443236))

            Try
                ' Result is declared As Object, so the response is reached through late binding;
                ' the Result.Pdu.VbList(n) calls below are resolved at run time. The Finally
                ' closes the socket even when Request throws, for example on a timeout, which then
                ' goes to the SnmpException handler.
                Result = target.Request(Req, Param)
            Finally
                target.Close()
            End Try

            ' Manufacturer is a fixed resource value, not read from the device; model, serial and
            ' hostName come from indices 0 to 2.
            model = Result.Pdu.VbList(0).Value.ToString
            Manufacturer = ResourceStrings.GetString(82433320)
            Dim serial As String = Result.Pdu.VbList(1).Value.ToString
            Dim hostName As String = Result.Pdu.VbList(2).Value.ToString
            equipGroup = String.Empty
            equipType = Result.Pdu.VbList(3).Value.ToString

            ' equipGroup is chosen from one of five device type values. Any other type leaves it
            ' as String.Empty, and that empty value reaches SaveInventoryReport.
            Select Case equipType
                Case ResourceStrings.GetString(82437027)
                    equipGroup = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    equipGroup = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    equipGroup = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    equipGroup = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    equipGroup = ResourceStrings.GetString(82436943)
            End Select

            esthour = Result.Pdu.VbList(4).Value.ToString
            Dim status As String = Result.Pdu.VbList(5).Value.ToString
            ' The raw value is stripped of a resource-defined token before HexToString converts
            ' it. colorText on the next line is built the same way from index 7.
            Dim mono As String = HexToString(Result.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim colorText As String = HexToString(Result.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' CInt throws if the value is not numeric. This block is outside the inner Try blocks,
            ' so such an error is not logged here and propagates out of the method.
            General_Cycles = CInt(Result.Pdu.VbList(8).Value.ToString)
            Dim Mono_Cycles As Integer = CInt(Result.Pdu.VbList(9).Value.ToString)
            Marker_Cycles = CInt(Result.Pdu.VbList(10).Value.ToString)
            ' Before and After each come from their own request rather than from the main GET.
            ' MemProc is their difference; for example, Before 512 and After 128 give 384, and it
            ' goes negative if After is larger.
            Before = QueryValueInt(Ip, Comunity, Protocol, ResourceStrings.GetString(82336593))
            After = QueryValueInt(Ip, Comunity, Protocol, ResourceStrings.GetString(82336552))
            Dim MemProc As Integer = Before - After

            ' Each of the six rows uses the same prefix of device name, serial, date and esthour,
            ' then a label and a value. The three cycle counters come first, then Before, After
            ' and MemProc. _deviceName and _deviceSerial are class fields and are not set in this
            ' method.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & inDate & ResourceStrings.GetString(82438990) & esthour & ResourceStrings.GetString(82436922) & General_Cycles)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & inDate & ResourceStrings.GetString(82438990) & esthour & ResourceStrings.GetString(82443894) & Mono_Cycles)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & inDate & ResourceStrings.GetString(82438990) & esthour & ResourceStrings.GetString(82443870) & Marker_Cycles)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & inDate & ResourceStrings.GetString(82438990) & esthour & ResourceStrings.GetString(82380239) & Before)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & inDate & ResourceStrings.GetString(82438990) & esthour & ResourceStrings.GetString(82380196) & After)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & inDate & ResourceStrings.GetString(82438990) & esthour & ResourceStrings.GetString(82380222) & MemProc)

            Try
                Reading = String.Empty
                ' splSerial and Ink_Cartridge come from _dh and stay the same for all five
                ' colours. Reading, Index_Ink, Color and Changed are reassigned in each colour
                ' block below.
                splSerial = CStr(_dh.Spl_Serial_Doc)
                Changed = String.Empty
                Ink_Cartridge = _dh.Ink_Cartridge
                Index_Ink = 0
                Color = String.Empty

                ''Color_Black
                Reading = Result.Pdu.VbList(11).Value.ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                ' Each colour block reads a reading at an odd index and a numeric index at the
                ' next even one, writes one detail row and then calls SaveSupplyLevel. Changed is
                ' always empty in these rows.
                Index_Ink = CInt(Result.Pdu.VbList(12).Value.ToString)
                Color = _dh.Color_Black
                Changed = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & inDate & ResourceStrings.GetString(82438990) & esthour & ResourceStrings.GetString(82438990) & General_Cycles & ResourceStrings.GetString(82438990) & Reading & ResourceStrings.GetString(82438990) & splSerial & ResourceStrings.GetString(82438990) & Changed & ResourceStrings.GetString(82438990) & Ink_Cartridge & ResourceStrings.GetString(82438990) & Index_Ink & ResourceStrings.GetString(82438990) & Color)
                ' The black block passes General_Cycles to SaveSupplyLevel; the other four colour
                ' blocks pass Marker_Cycles. The detail rows use General_Cycles for every colour.
                SaveSupplyLevel(_deviceName, _deviceSerial, inTime, model, Manufacturer, esthour, _dh.Ink_Cartridge, _dh.Color_Black, Reading, General_Cycles, splSerial, Index_Ink)

                ''Color_Black_K2
                Reading = Result.Pdu.VbList(13).Value.ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                Index_Ink = CInt(Result.Pdu.VbList(14).Value.ToString)
                Color = _dh.Color_Black_K2
                Changed = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & inDate & ResourceStrings.GetString(82438990) & esthour & ResourceStrings.GetString(82438990) & General_Cycles & ResourceStrings.GetString(82438990) & Reading & ResourceStrings.GetString(82438990) & splSerial & ResourceStrings.GetString(82438990) & Changed & ResourceStrings.GetString(82438990) & Ink_Cartridge & ResourceStrings.GetString(82438990) & Index_Ink & ResourceStrings.GetString(82438990) & Color)
                ' The colours run in a fixed order: black, second black, cyan, magenta, yellow. An
                ' exception in one block skips the colours after it, but rows and saves already
                ' done for earlier colours are kept.
                SaveSupplyLevel(_deviceName, _deviceSerial, inTime, model, Manufacturer, esthour, _dh.Ink_Cartridge, _dh.Color_Black_K2, Reading, Marker_Cycles, splSerial, Index_Ink)

                ''Color_Cyan
                Reading = Result.Pdu.VbList(15).Value.ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                Index_Ink = CInt(Result.Pdu.VbList(16).Value.ToString)
                Color = _dh.Color_Cyan
                Changed = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & inDate & ResourceStrings.GetString(82438990) & esthour & ResourceStrings.GetString(82438990) & General_Cycles & ResourceStrings.GetString(82438990) & Reading & ResourceStrings.GetString(82438990) & splSerial & ResourceStrings.GetString(82438990) & Changed & ResourceStrings.GetString(82438990) & Ink_Cartridge & ResourceStrings.GetString(82438990) & Index_Ink & ResourceStrings.GetString(82438990) & Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, inTime, model, Manufacturer, esthour, _dh.Ink_Cartridge, _dh.Color_Cyan, Reading, Marker_Cycles, splSerial, Index_Ink)

                ''Color_Magenta
                Reading = Result.Pdu.VbList(17).Value.ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                Index_Ink = CInt(Result.Pdu.VbList(18).Value.ToString)
                Color = _dh.Color_Magenta
                Changed = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & inDate & ResourceStrings.GetString(82438990) & esthour & ResourceStrings.GetString(82438990) & General_Cycles & ResourceStrings.GetString(82438990) & Reading & ResourceStrings.GetString(82438990) & splSerial & ResourceStrings.GetString(82438990) & Changed & ResourceStrings.GetString(82438990) & Ink_Cartridge & ResourceStrings.GetString(82438990) & Index_Ink & ResourceStrings.GetString(82438990) & Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, inTime, model, Manufacturer, esthour, _dh.Ink_Cartridge, _dh.Color_Magenta, Reading, Marker_Cycles, splSerial, Index_Ink)

                ''Color_Yellow
                Reading = Result.Pdu.VbList(19).Value.ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                Index_Ink = CInt(Result.Pdu.VbList(20).Value.ToString)
                Color = _dh.Color_Yellow
                Changed = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & inDate & ResourceStrings.GetString(82438990) & esthour & ResourceStrings.GetString(82438990) & General_Cycles & ResourceStrings.GetString(82438990) & Reading & ResourceStrings.GetString(82438990) & splSerial & ResourceStrings.GetString(82438990) & Changed & ResourceStrings.GetString(82438990) & Ink_Cartridge & ResourceStrings.GetString(82438990) & Index_Ink & ResourceStrings.GetString(82438990) & Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, inTime, model, Manufacturer, esthour, _dh.Ink_Cartridge, _dh.Color_Yellow, Reading, Marker_Cycles, splSerial, Index_Ink)

            Catch ex As Exception
                ' The entry is framed by separator lines, followed by timestamped lines for the
                ' stage message, the IP and the exception text, and then GravaLogError is called.
                ' Execution then continues with alerts and output, so a supply failure does not
                ' stop the inventory record.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alertas and Eventos are class fields assigned by this poll. These two calls are
            ' outside any inner Try, so only an SnmpException from them is caught by this method.
            Alertas = GetDeviceAlerts(Ip, Comunity, Protocol)
            Eventos = _deviceEvents.GetDeviceAlerts(Ip, Comunity, Protocol, esthour, _deviceName, _deviceSerial, General_Cycles)

            Try
                ' WriteXMLData runs before SaveInventoryReport. If it throws, the inventory record
                ' is skipped and the error is logged with its own stage message.
                WriteXMLData(Ip, Comunity, Protocol, Manufacturer, model, esthour, inDate)
                SaveInventoryReport(_deviceName, _deviceSerial, inDate, Manufacturer, model, esthour, status, hostName, equipGroup, mono, colorText, Ip, serial, groupIn, groupMono)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch snmpEx As SnmpSharpNet.SnmpException
            ' This handler covers SNMP failures from any point in the method, including the main
            ' GET, using the same framed log layout with its own stage message.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

End Class
