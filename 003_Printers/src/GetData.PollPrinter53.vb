' Polls one printer over SNMP with a single Get request and turns the answer into page-counter
' rows, supply-level rows and an inventory record. PollPrinter53 clears _reportLines and
' _detailLines, builds the request, sends it, then reads the response by position: identity and
' counter values first, then eight supply entries of three values each. Each supply is parsed,
' saved with SaveSupplyLevel and logged on its own. After that, alerts and events are fetched with
' the same IP, community and version. WriteXMLData then runs, followed by SaveInventoryReport.
' Failures end up either in trace logs or in _errorLog, which GravaLogError writes.
Imports System.Net
Imports System.Text
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Xml.Serialization
Imports System.Security.Cryptography
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic.Devices
Imports SnmpSharpNet


Partial Public Class GetData

#Region "Get Data"

    ''' <summary>
    ''' IP, CommunityString and versao feed both this request and the later alert, event and XML
    ''' calls, so all of them reach the same device with the same credentials. The values read here
    ''' reach the rest of the program through _reportLines, _detailLines, Alertas, Eventos and the
    ''' save calls, not through a return value. Only SnmpException is caught at this level; other
    ''' exceptions raised outside the inner Try blocks go to the caller.
    ''' </summary>
    Private Sub PollPrinter53(ByVal IP As String, ByVal CommunityString As String, ByVal versao As String, ByVal clearOIDBuffer As Boolean)

        Try

            ' DeviceHomolog is set before any network work, so it holds this value even when the
            ' request later fails.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            Dim report_model As String
            Dim Agent As Object
            Dim snmpPdu As SnmpSharpNet.Pdu
            Dim report_oid_description As String
            Dim report_supply_color As String
            Dim report_supply_capacity As String
            Dim report_supply_type As String
            Dim report_supply_percent As Integer
            Dim report_supply_model As String
            Dim DeviceSN As String
            Dim SupplyData As String()
            Dim SupplyGroup As String
            Dim param As SnmpSharpNet.AgentParameters

            ' The community string is wrapped as an OctetString because AgentParameters takes it
            ' in that form; it acts as the credential for every OID in the request.
            Dim communityOctets As New OctetString(CommunityString)

            param = New SnmpSharpNet.AgentParameters(communityOctets)


            ' geral and impressora are read here but only used as the last two arguments of
            ' SaveInventoryReport.
            Dim geral As String = ResourceStrings.GetString(82443000)
            Dim impressora As String = ResourceStrings.GetString(82437233)

            '//DATA E HORA DA COLETA DO DADOS
            Dim DataHoraColeta As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' DataHoraColeta goes into the counter rows and the inventory record, while DataColeta
            ' goes into the supply rows. Both come from separate DateTime.Now calls with different
            ' format strings.
            Dim DataColeta As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            '//LIMPAR COLLECTION ANTES DE USAR
            _reportLines.Clear()
            ' Both collections are emptied so that rows left from an earlier poll of another
            ' device cannot mix with this device's rows. Everything added below belongs to this
            ' call only.
            _detailLines.Clear()


            ' versao is upper-cased and trimmed before matching, so casing or stray spaces in the
            ' configured version do not matter. Only param.Version affects the request. The packet
            ' object created in each branch is replaced by the response that target.Request
            ' returns. If no branch matches, param.Version keeps whatever value AgentParameters
            ' was built with.
            Select Case versao.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    Agent = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    Agent = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    Agent = New SnmpV3Packet

            End Select


            ' The IpAddress is built from the IP text given by the caller.
            Dim ipadd As New SnmpSharpNet.IpAddress(IP)
            ' The target uses UDP port 161 (the standard SNMP agent port), a 2000 ms timeout and 1
            ' retry. With these values an unreachable device adds only a few seconds to the poll.
            Dim target As New UdpTarget(ipadd, 161, 2000, 1)

            ' A single Get PDU carries all OIDs, so the device answers everything in one response.
            snmpPdu = New Pdu(PduType.Get)

            ' The response is read by position, so the order of these Add calls fixes every index
            ' used below. There are 43 OIDs, at positions 0 to 42. The code reads position 1 and
            ' positions 3 to 18 for identity and counters. Positions 19 to 42 hold eight supplies
            ' with three entries each. Inserting or removing an OID shifts every later index and
            ' makes the parsing read the wrong values.
            snmpPdu.VbList.Add(ResourceStrings.GetString(82365051))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82392063))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82392030))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82391976))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82439209))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82397990))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82398015))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82436139))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82401073))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82439184))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82365018))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82364969))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82364932))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82365395))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82365358))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82365308))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82365261))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82365210))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82365675))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82442369))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82442339))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82442309))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82442279))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82442745))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82442715))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82437954))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82437924))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82437894))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82442932))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82442902))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82442856))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82443206))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82443134))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82443088))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82443058))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82443498))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82443468))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82443438))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82443366))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82443320))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82443290))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82443730))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82443700))

            ' The request is sent once for all 43 OIDs. Errors raised by SnmpSharpNet as
            ' SnmpException are handled by the outer catch, which logs the IP.
            Try
                Agent = target.Request(snmpPdu, param)
            Finally
                ' Closing in Finally releases the UDP socket even when Request throws. Everything
                ' after this line works only on the response already held in Agent.
                target.Close()
            End Try

            ' ReportGroup and SupplyGroup use the same resource string, so inventory and supply
            ' rows carry the same group value. ReportSource is shared by every save and trace call
            ' in this method.
            Dim ReportGroup As String = ResourceStrings.GetString(82364652)
            Dim ReportSource As String = ResourceStrings.GetString(82360800)

            ' ColorCode is written into every counter row, becomes report_model for every supply
            ' row, and is passed to the event, XML and inventory calls.
            Dim ColorCode As String = Agent.Pdu.VbList(1).Value.ToString
            Dim Deviceversion As String = Agent.Pdu.VbList(3).Value.ToString
            Dim DeviceAvailable As String = Agent.Pdu.VbList(4).Value.ToString

            ' Each occurrence of one resource string is removed from positions 5 and 6 before
            ' HexToString converts what remains.
            Dim DeviceAlerts As String = HexToString(Agent.Pdu.VbList(5).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim DeviceStatus As String = HexToString(Agent.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Index 8 is split on ';', and its second field on ','. Only countINT(0) is used, as
            ' the counter passed to SaveInventoryReport. Example: "x;1500,200" gives countINT =
            ' {"1500", "200"}, and "1500" is saved. Text without a ';' throws
            ' IndexOutOfRangeException here, which the SnmpException catch does not handle.
            Dim Intervalos As String() = Agent.Pdu.VbList(8).Value.ToString.Split(";"c)
            Dim countINT As String() = Intervalos(1).Split(","c)

            ' CInt needs numeric text. A non-numeric value throws InvalidCastException, and a
            ' value above Int32.MaxValue throws OverflowException. Neither is an SnmpException,
            ' and these lines are not inside an inner Try, so either one leaves the method before
            ' any row is added.
            Dim countcolor As Integer = CInt(Agent.Pdu.VbList(9).Value.ToString)
            Dim countgrayscale As Integer = CInt(Agent.Pdu.VbList(10).Value.ToString)
            Dim countduplex As Integer = CInt(Agent.Pdu.VbList(11).Value.ToString)

            ' Positions 12 to 18 are converted the same way as 9 to 11. Together they give the ten
            ' counters that become the ten rows of _reportLines.
            Dim CountColorDigit As Integer = CInt(Agent.Pdu.VbList(12).Value.ToString)
            Dim CountColor1Digit As Integer = CInt(Agent.Pdu.VbList(13).Value.ToString)
            Dim CountLargeColorDigit As Integer = CInt(Agent.Pdu.VbList(14).Value.ToString)
            Dim CountLargeColor1Digit As Integer = CInt(Agent.Pdu.VbList(15).Value.ToString)
            Dim CountCopy1Digit As Integer = CInt(Agent.Pdu.VbList(16).Value.ToString)
            Dim CountCopyDigit As Integer = CInt(Agent.Pdu.VbList(17).Value.ToString)
            Dim CountLargeCopyDigit As Integer = CInt(Agent.Pdu.VbList(18).Value.ToString)

            ' PrinterType is read from position 7.
            Dim PrinterType As String = Agent.Pdu.VbList(7).Value.ToString

            ' Each counter row is device name, serial, collection time and ColorCode joined by the
            ' same separator string. A separate resource string, one per counter, sits before each
            ' value. The ten rows share one layout and differ only in that string and the value.
            ' Their order here is the order they have in _reportLines.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraColeta & ResourceStrings.GetString(82438990) & ColorCode & ResourceStrings.GetString(82436922) & countcolor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraColeta & ResourceStrings.GetString(82438990) & ColorCode & ResourceStrings.GetString(82443894) & countgrayscale)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraColeta & ResourceStrings.GetString(82438990) & ColorCode & ResourceStrings.GetString(82443870) & countduplex)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraColeta & ResourceStrings.GetString(82438990) & ColorCode & ResourceStrings.GetString(82380222) & CountColorDigit)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraColeta & ResourceStrings.GetString(82438990) & ColorCode & ResourceStrings.GetString(82380196) & CountColor1Digit)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraColeta & ResourceStrings.GetString(82438990) & ColorCode & ResourceStrings.GetString(82407848) & CountLargeColorDigit)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraColeta & ResourceStrings.GetString(82438990) & ColorCode & ResourceStrings.GetString(82407824) & CountLargeColor1Digit)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraColeta & ResourceStrings.GetString(82438990) & ColorCode & ResourceStrings.GetString(82365624) & CountCopy1Digit)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraColeta & ResourceStrings.GetString(82438990) & ColorCode & ResourceStrings.GetString(82365601) & CountCopyDigit)
            ' The last counter row is followed by the supply section. The counter rows are already
            ' in _reportLines even if every supply later fails.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraColeta & ResourceStrings.GetString(82438990) & ColorCode & ResourceStrings.GetString(82365579) & CountLargeCopyDigit)

            ' The fields are reset before the first supply. As a result, an exception in the first
            ' block logs empty text instead of values left over from an earlier call.
            Try

                report_oid_description = String.Empty
                report_supply_model = String.Empty
                report_supply_capacity = String.Empty
                report_supply_type = String.Empty
                report_supply_color = String.Empty
                report_supply_percent = 0
                DeviceSN = _deviceSerial
                ' report_model and SupplyGroup stay the same for all eight supplies. Only
                ' description, capacity, type, colour and percent change from block to block.
                report_model = ColorCode
                SupplyGroup = ResourceStrings.GetString(82364652)

                ' Each supply has its own Try. A bad or missing value for one supply is traced and
                ' skipped, and the next supply is still read and saved.
                Try
                    ' The toner description text at position 19 is trimmed, has one resource
                    ' string replaced by another, and is split on ';'. Field 0 becomes the
                    ' description and field 1 the capacity. Text without a ';' throws
                    ' IndexOutOfRangeException at SupplyData(1), which this block's catch handles.
                    SupplyData = Agent.Pdu.VbList(19).Value.ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Split(";"c)
                    report_oid_description = SupplyData(0)
                    report_supply_model = String.Empty
                    ' Capacity comes from the description text itself and not from a separate OID.
                    ' Extra fields after the second ';' are ignored.
                    report_supply_capacity = SupplyData(1)
                    report_supply_type = _dh.Toner
                    report_supply_color = _dh.Color_Black
                    ' The percent is level divided by maximum, times 100. With VB's / operator
                    ' this is floating-point division, and CInt then rounds to the nearest even
                    ' integer. Level 3000 and maximum 12000 give 25. Level 1 and maximum 8 give
                    ' 12.5, which becomes 12. A maximum of 0 gives Infinity or NaN, so CInt throws
                    ' OverflowException; the catch below handles it and no row is added.
                    report_supply_percent = CInt(CInt(Agent.Pdu.VbList(21).Value.ToString) / CInt(Agent.Pdu.VbList(20).Value.ToString) * 100)
                    ' The fields are device name, serial, collection date, model, page counter,
                    ' description, capacity, supply model (empty), type, percent and colour. Black
                    ' toner and black drum pass countcolor as the counter, and the other colours
                    ' pass countduplex. The SaveSupplyLevel call below passes that same counter.
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & DeviceSN & ResourceStrings.GetString(82438990) & DataColeta & ResourceStrings.GetString(82438990) & report_model & ResourceStrings.GetString(82438990) & countcolor & ResourceStrings.GetString(82438990) & report_oid_description & ResourceStrings.GetString(82438990) & report_supply_capacity & ResourceStrings.GetString(82438990) & report_supply_model & ResourceStrings.GetString(82438990) & report_supply_type & ResourceStrings.GetString(82438990) & report_supply_percent & ResourceStrings.GetString(82438990) & report_supply_color)
                    ' The row goes into _detailLines before the save. A failure inside
                    ' SaveSupplyLevel therefore still leaves this supply's row in the collection,
                    ' and only the trace log records the problem.
                    SaveSupplyLevel(_deviceName, DeviceSN, DataColeta, ReportSource, SupplyGroup, report_model, report_supply_type, report_supply_color, report_oid_description, countcolor, report_supply_capacity, report_supply_percent)
                Catch ex As Exception
                    ' The three trace entries share one heading built from ReportSource and
                    ' report_model. They record the description and colour, then the source and
                    ' model, then the exception message. If the failure happens before the colour
                    ' is assigned, the logged colour is the previous block's value. For example, a
                    ' yellow toner failing at SupplyData(1) logs its own new description with the
                    ' black colour from the block before.
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & ReportSource & ResourceStrings.GetString(82413855) & report_model, ResourceStrings.GetString(82438937) & report_oid_description & ResourceStrings.GetString(82414465) & report_supply_color)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & ReportSource & ResourceStrings.GetString(82413855) & report_model, ResourceStrings.GetString(82439418) & ReportSource & ResourceStrings.GetString(82414465) & report_model)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & ReportSource & ResourceStrings.GetString(82413855) & report_model, ex.Message)
                End Try

                Try
                    ' Yellow toner uses the same three-entry layout as black: description at 22,
                    ' maximum at 23, level at 24.
                    SupplyData = Agent.Pdu.VbList(22).Value.ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Split(";"c)
                    report_oid_description = SupplyData(0)
                    report_supply_model = String.Empty
                    report_supply_capacity = SupplyData(1)
                    report_supply_type = _dh.Toner
                    report_supply_color = _dh.Color_Yellow
                    ' The result is level at 24 over maximum at 23, with the same rounding and
                    ' zero-maximum behaviour as black toner.
                    report_supply_percent = CInt(CInt(Agent.Pdu.VbList(24).Value.ToString) / CInt(Agent.Pdu.VbList(23).Value.ToString) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & DeviceSN & ResourceStrings.GetString(82438990) & DataColeta & ResourceStrings.GetString(82438990) & report_model & ResourceStrings.GetString(82438990) & countduplex & ResourceStrings.GetString(82438990) & report_oid_description & ResourceStrings.GetString(82438990) & report_supply_capacity & ResourceStrings.GetString(82438990) & report_supply_model & ResourceStrings.GetString(82438990) & report_supply_type & ResourceStrings.GetString(82438990) & report_supply_percent & ResourceStrings.GetString(82438990) & report_supply_color)
                    SaveSupplyLevel(_deviceName, DeviceSN, DataColeta, ReportSource, SupplyGroup, report_model, report_supply_type, report_supply_color, report_oid_description, countduplex, report_supply_capacity, report_supply_percent)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & ReportSource & ResourceStrings.GetString(82413855) & report_model, ResourceStrings.GetString(82438937) & report_oid_description & ResourceStrings.GetString(82414465) & report_supply_color)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & ReportSource & ResourceStrings.GetString(82413855) & report_model, ResourceStrings.GetString(82439418) & ReportSource & ResourceStrings.GetString(82414465) & report_model)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & ReportSource & ResourceStrings.GetString(82413855) & report_model, ex.Message)
                End Try

                Try
                    ' Magenta toner reads description at 25, maximum at 26, level at 27, parsed
                    ' the same way as the toner blocks above.
                    SupplyData = Agent.Pdu.VbList(25).Value.ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Split(";"c)
                    report_oid_description = SupplyData(0)
                    report_supply_model = String.Empty
                    report_supply_capacity = SupplyData(1)
                    report_supply_type = _dh.Toner
                    report_supply_color = _dh.Color_Magenta
                    report_supply_percent = CInt(CInt(Agent.Pdu.VbList(27).Value.ToString) / CInt(Agent.Pdu.VbList(26).Value.ToString) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & DeviceSN & ResourceStrings.GetString(82438990) & DataColeta & ResourceStrings.GetString(82438990) & report_model & ResourceStrings.GetString(82438990) & countduplex & ResourceStrings.GetString(82438990) & report_oid_description & ResourceStrings.GetString(82438990) & report_supply_capacity & ResourceStrings.GetString(82438990) & report_supply_model & ResourceStrings.GetString(82438990) & report_supply_type & ResourceStrings.GetString(82438990) & report_supply_percent & ResourceStrings.GetString(82438990) & report_supply_color)
                    SaveSupplyLevel(_deviceName, DeviceSN, DataColeta, ReportSource, SupplyGroup, report_model, report_supply_type, report_supply_color, report_oid_description, countduplex, report_supply_capacity, report_supply_percent)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & ReportSource & ResourceStrings.GetString(82413855) & report_model, ResourceStrings.GetString(82438937) & report_oid_description & ResourceStrings.GetString(82414465) & report_supply_color)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & ReportSource & ResourceStrings.GetString(82413855) & report_model, ResourceStrings.GetString(82439418) & ReportSource & ResourceStrings.GetString(82414465) & report_model)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & ReportSource & ResourceStrings.GetString(82413855) & report_model, ex.Message)
                End Try

                Try
                    ' Cyan toner reads description at 28, maximum at 29, level at 30. It is the
                    ' last supply whose description is split for a capacity.
                    SupplyData = Agent.Pdu.VbList(28).Value.ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Split(";"c)
                    report_oid_description = SupplyData(0)
                    report_supply_model = String.Empty
                    report_supply_capacity = SupplyData(1)
                    report_supply_type = _dh.Toner
                    report_supply_color = _dh.Color_Cyan
                    report_supply_percent = CInt(CInt(Agent.Pdu.VbList(30).Value.ToString) / CInt(Agent.Pdu.VbList(29).Value.ToString) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & DeviceSN & ResourceStrings.GetString(82438990) & DataColeta & ResourceStrings.GetString(82438990) & report_model & ResourceStrings.GetString(82438990) & countduplex & ResourceStrings.GetString(82438990) & report_oid_description & ResourceStrings.GetString(82438990) & report_supply_capacity & ResourceStrings.GetString(82438990) & report_supply_model & ResourceStrings.GetString(82438990) & report_supply_type & ResourceStrings.GetString(82438990) & report_supply_percent & ResourceStrings.GetString(82438990) & report_supply_color)
                    SaveSupplyLevel(_deviceName, DeviceSN, DataColeta, ReportSource, SupplyGroup, report_model, report_supply_type, report_supply_color, report_oid_description, countduplex, report_supply_capacity, report_supply_percent)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & ReportSource & ResourceStrings.GetString(82413855) & report_model, ResourceStrings.GetString(82438937) & report_oid_description & ResourceStrings.GetString(82414465) & report_supply_color)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & ReportSource & ResourceStrings.GetString(82413855) & report_model, ResourceStrings.GetString(82439418) & ReportSource & ResourceStrings.GetString(82414465) & report_model)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & ReportSource & ResourceStrings.GetString(82413855) & report_model, ex.Message)
                End Try

                ' Drum descriptions are used whole without splitting, so they may contain ';', and
                ' capacity stays empty. The black drum reads description at 31, maximum at 32,
                ' level at 33.
                Try
                    report_oid_description = Agent.Pdu.VbList(31).Value.ToString
                    report_supply_model = String.Empty
                    report_supply_capacity = String.Empty
                    report_supply_type = _dh.Drum_Photoconductor
                    report_supply_color = _dh.Color_Black
                    ' The same level-over-maximum calculation is used. For example, level 45000
                    ' and maximum 60000 give 75.
                    report_supply_percent = CInt(CInt(Agent.Pdu.VbList(33).Value.ToString) / CInt(Agent.Pdu.VbList(32).Value.ToString) * 100)
                    ' The black drum, like black toner, records countcolor as its counter. The
                    ' coloured drums record countduplex.
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & DeviceSN & ResourceStrings.GetString(82438990) & DataColeta & ResourceStrings.GetString(82438990) & report_model & ResourceStrings.GetString(82438990) & countcolor & ResourceStrings.GetString(82438990) & report_oid_description & ResourceStrings.GetString(82438990) & report_supply_capacity & ResourceStrings.GetString(82438990) & report_supply_model & ResourceStrings.GetString(82438990) & report_supply_type & ResourceStrings.GetString(82438990) & report_supply_percent & ResourceStrings.GetString(82438990) & report_supply_color)
                    SaveSupplyLevel(_deviceName, DeviceSN, DataColeta, ReportSource, SupplyGroup, report_model, report_supply_type, report_supply_color, report_oid_description, countcolor, report_supply_capacity, report_supply_percent)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & ReportSource & ResourceStrings.GetString(82413855) & report_model, ResourceStrings.GetString(82438937) & report_oid_description & ResourceStrings.GetString(82414465) & report_supply_color)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & ReportSource & ResourceStrings.GetString(82413855) & report_model, ResourceStrings.GetString(82439418) & ReportSource & ResourceStrings.GetString(82414465) & report_model)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & ReportSource & ResourceStrings.GetString(82413855) & report_model, ex.Message)
                End Try

                ' The yellow drum reads description at 34, maximum at 35, level at 36.
                Try
                    report_oid_description = Agent.Pdu.VbList(34).Value.ToString
                    report_supply_model = String.Empty
                    report_supply_capacity = String.Empty
                    report_supply_type = _dh.Drum_Photoconductor
                    report_supply_color = _dh.Color_Yellow
                    ' Level at 36 over maximum at 35. For example, 0 over 50000 gives 0, which is
                    ' saved as a valid reading and not treated as a failure.
                    report_supply_percent = CInt(CInt(Agent.Pdu.VbList(36).Value.ToString) / CInt(Agent.Pdu.VbList(35).Value.ToString) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & DeviceSN & ResourceStrings.GetString(82438990) & DataColeta & ResourceStrings.GetString(82438990) & report_model & ResourceStrings.GetString(82438990) & countduplex & ResourceStrings.GetString(82438990) & report_oid_description & ResourceStrings.GetString(82438990) & report_supply_capacity & ResourceStrings.GetString(82438990) & report_supply_model & ResourceStrings.GetString(82438990) & report_supply_type & ResourceStrings.GetString(82438990) & report_supply_percent & ResourceStrings.GetString(82438990) & report_supply_color)
                    SaveSupplyLevel(_deviceName, DeviceSN, DataColeta, ReportSource, SupplyGroup, report_model, report_supply_type, report_supply_color, report_oid_description, countduplex, report_supply_capacity, report_supply_percent)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & ReportSource & ResourceStrings.GetString(82413855) & report_model, ResourceStrings.GetString(82438937) & report_oid_description & ResourceStrings.GetString(82414465) & report_supply_color)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & ReportSource & ResourceStrings.GetString(82413855) & report_model, ResourceStrings.GetString(82439418) & ReportSource & ResourceStrings.GetString(82414465) & report_model)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & ReportSource & ResourceStrings.GetString(82413855) & report_model, ex.Message)
                End Try

                Try
                    ' The magenta drum reads description at 37, maximum at 38, level at 39.
                    report_oid_description = Agent.Pdu.VbList(37).Value.ToString
                    report_supply_model = String.Empty
                    report_supply_capacity = String.Empty
                    report_supply_type = _dh.Drum_Photoconductor
                    report_supply_color = _dh.Color_Magenta
                    report_supply_percent = CInt(CInt(Agent.Pdu.VbList(39).Value.ToString) / CInt(Agent.Pdu.VbList(38).Value.ToString) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & DeviceSN & ResourceStrings.GetString(82438990) & DataColeta & ResourceStrings.GetString(82438990) & report_model & ResourceStrings.GetString(82438990) & countduplex & ResourceStrings.GetString(82438990) & report_oid_description & ResourceStrings.GetString(82438990) & report_supply_capacity & ResourceStrings.GetString(82438990) & report_supply_model & ResourceStrings.GetString(82438990) & report_supply_type & ResourceStrings.GetString(82438990) & report_supply_percent & ResourceStrings.GetString(82438990) & report_supply_color)
                    SaveSupplyLevel(_deviceName, DeviceSN, DataColeta, ReportSource, SupplyGroup, report_model, report_supply_type, report_supply_color, report_oid_description, countduplex, report_supply_capacity, report_supply_percent)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & ReportSource & ResourceStrings.GetString(82413855) & report_model, ResourceStrings.GetString(82438937) & report_oid_description & ResourceStrings.GetString(82414465) & report_supply_color)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & ReportSource & ResourceStrings.GetString(82413855) & report_model, ResourceStrings.GetString(82439418) & ReportSource & ResourceStrings.GetString(82414465) & report_model)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & ReportSource & ResourceStrings.GetString(82413855) & report_model, ex.Message)
                End Try

                Try
                    ' The cyan drum reads the last three positions of the request: description at
                    ' 40, maximum at 41, level at 42.
                    report_oid_description = Agent.Pdu.VbList(40).Value.ToString
                    report_supply_model = String.Empty
                    report_supply_capacity = String.Empty
                    report_supply_type = _dh.Drum_Photoconductor
                    report_supply_color = _dh.Color_Cyan
                    report_supply_percent = CInt(CInt(Agent.Pdu.VbList(42).Value.ToString) / CInt(Agent.Pdu.VbList(41).Value.ToString) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & DeviceSN & ResourceStrings.GetString(82438990) & DataColeta & ResourceStrings.GetString(82438990) & report_model & ResourceStrings.GetString(82438990) & countduplex & ResourceStrings.GetString(82438990) & report_oid_description & ResourceStrings.GetString(82438990) & report_supply_capacity & ResourceStrings.GetString(82438990) & report_supply_model & ResourceStrings.GetString(82438990) & report_supply_type & ResourceStrings.GetString(82438990) & report_supply_percent & ResourceStrings.GetString(82438990) & report_supply_color)
                    SaveSupplyLevel(_deviceName, DeviceSN, DataColeta, ReportSource, SupplyGroup, report_model, report_supply_type, report_supply_color, report_oid_description, countduplex, report_supply_capacity, report_supply_percent)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & ReportSource & ResourceStrings.GetString(82413855) & report_model, ResourceStrings.GetString(82438937) & report_oid_description & ResourceStrings.GetString(82414465) & report_supply_color)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & ReportSource & ResourceStrings.GetString(82413855) & report_model, ResourceStrings.GetString(82439418) & ReportSource & ResourceStrings.GetString(82414465) & report_model)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & ReportSource & ResourceStrings.GetString(82413855) & report_model, ex.Message)
                End Try

            Catch ex As Exception

            End Try

            ' Alerts and events are fetched after the SNMP target is closed, using the same IP,
            ' community and version. They are not inside a Try here, so an exception from either
            ' one skips WriteXMLData and SaveInventoryReport unless it is an SnmpException.
            Alertas = GetDeviceAlerts(IP, CommunityString, versao)
            ' ColorCode, the device identity and countcolor are passed so that the events can be
            ' tied to the same model and counter as the rows above.
            Eventos = _deviceEvents.GetDeviceAlerts(IP, CommunityString, versao, ColorCode, _deviceName, _deviceSerial, countcolor)

            Try
                ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped and the
                ' failure goes to the error log.
                WriteXMLData(IP, CommunityString, versao, ReportGroup, ReportSource, ColorCode, DataHoraColeta)
                ' The counter stored in the inventory record is countINT(0) from the split text at
                ' position 8, not one of the integer counters. The alert and status text decoded
                ' from positions 5 and 6 is passed along with position 4 and the version text from
                ' position 3.
                SaveInventoryReport(_deviceName, _deviceSerial, DataHoraColeta, ReportGroup, ReportSource, ColorCode, countINT(0), DeviceAvailable, String.Empty, DeviceAlerts, DeviceStatus, IP, Deviceversion, geral, impressora)
            Catch ex As Exception
                ' The error block starts and ends with the same resource string, so each failure
                ' appears as one bracketed group in _errorLog. The lines in between are
                ' time-stamped with the DataHoraColeta format.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError is called right after the group is added, so this failure's
                ' entries are handed on while the poll is still running.
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' The SNMP error group records a fixed message, the polled IP and the exception
            ' message, each time-stamped, inside the same bracketing lines as the error block
            ' above. Any rows already added to _reportLines or _detailLines before the exception
            ' remain there.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82365114))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' After GravaLogError the method returns normally, so the caller sees no exception for
            ' SNMP failures.
            GravaLogError()
        End Try

    End Sub

#End Region

End Class
