' Polls one printer over SNMP with a single Get request, turns the answer into text lines and
' hands them to the class's save routines. The method builds a PDU of 61 entries taken from
' ResourceStrings, sends it through a UdpTarget, and then reads the response by position, so each
' VbList index below depends on the order of the Add calls. Counters become report lines in the
' shared _reportLines list. Each consumable becomes a detail line in _detailLines plus a
' SaveSupplyLevel call, and both lists are cleared at the start of every run. After the parts, the
' alert lookups run, and then WriteXMLData and SaveInventoryReport store the inventory data.
' Failures inside the counter groups and the per-part blocks are swallowed or traced so the rest
' still runs, while SNMP failures and inventory-save failures go to _errorLog and GravaLogError.
Imports System.Math
Imports System.DateTime
Imports TorneRo.Resources.Library
Imports System.Text.RegularExpressions
Imports SnmpSharpNet

Partial Public Class GetData


    ''' <summary>
    ''' Polls the device at IP_Address using the given community string. Version is upper-cased and
    ''' trimmed, then matched against three resource strings that select SNMP version 1, 2 or 3.
    ''' Nothing is returned: results are left in _reportLines and _detailLines and passed to the
    ''' save and log routines.
    ''' </summary>
    Private Sub PollSnmpDevice15(ByVal IP_Address As String, ByVal Community As String, ByVal Version As String, ByVal TrySNMPv1 As Boolean)

        ' Only SnmpSharpNet.SnmpException is caught at this level. Any other exception raised
        ' outside the inner Try blocks leaves the method to its caller. Examples are a failed
        ' conversion of the three main counters or a position-8 value without a ';'.
        Try

            ' First of several progress traces. They run before the request, after it, before the
            ' counters, before the status read and before the parts, so the last one logged shows
            ' how far a run got.
            _logger.TraceLog(ResourceStrings.GetString(82360904), ResourceStrings.GetString(82379739))

            'Initialize SnmpSharpNet Objects 
            DeviceHomolog = ResourceStrings.GetString(82437252)
            Dim request As Pdu
            ' These hold the fields of one consumable at a time and are overwritten by each part
            ' block below. The value seen in a catch is whatever the last successful assignment
            ' left.
            Dim ip_TonerEstoque, ipTonerMarker, ip_DeviceName,
                ip_Descr As String, ipSerialNumber As String
            Dim ip_Data As String
            Dim ip_NetVer As String
            Dim ip_OidType As String
            Dim output As String
            ' Declared as Object, so result.Pdu.VbList(...) is resolved by late binding at run
            ' time. This relies on Option Strict Off, and a mistyped member fails only when its
            ' line runs.
            Dim result As Object
            Dim DataConsumo As String
            Dim DataInsert As String
            Dim NetVer As String
            Dim OID_Type As String
            ' These are filled from the device as text and converted to Integer on assignment. A
            ' value that is not a whole number within the Integer range throws at that assignment.
            Dim Toner_CapacityUnits As Integer
            Dim TonerLevel As Integer
            Dim Total_paginas_mono, Total_paginas As Integer
            Dim pagecnt_A4, pagecnt_A3 As Integer

            ' Holds the split pieces of the current part's name value. Index 0 is the part name
            ' and, for the four toners, index 1 is the marker.
            Dim aryname As String()

            ' The community string is wrapped as an OctetString. AgentParameters carries it
            ' together with the protocol version chosen in the Select Case below.
            Dim P As New OctetString(Community)
            Dim param As New AgentParameters(P)

            ' Resultset and Device_Serial are fixed resource strings, not device data, and are
            ' only passed on to SaveInventoryReport. Device_Serial is distinct from DeviceSerial,
            ' which is read from position 4, and from the _deviceSerial field used in every line.
            Dim Resultset As String = ResourceStrings.GetString(82443000)
            Dim Device_Serial As String = ResourceStrings.GetString(82437233)
            ' Each stamp is taken once, so every line of this poll carries the same time.
            ' DataInsert goes into the report lines and the inventory save, and the error-log
            ' entries reuse its format with their own time. DataConsumo goes into the detail lines
            ' and SaveSupplyLevel.
            DataInsert = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            DataConsumo = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both lists are class fields cleared at the start of each run. Anything needed from
            ' the previous poll must be read before this method runs again.
            _reportLines.Clear()
            _detailLines.Clear()

            ' If Version matches none of the three strings, param.Version keeps whatever
            ' AgentParameters starts with, and result stays Nothing until Request overwrites it.
            Select Case Version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet
            End Select

            Dim ip_add As New SnmpSharpNet.IpAddress(IP_Address)
            ' Uses the standard SNMP port 161, a 2000 ms timeout and one retry, in the order
            ' SnmpSharpNet's UdpTarget constructor takes them.
            Dim target As New UdpTarget(ip_add, 161, 2000, 1)

            ' In an SNMP Get the agent answers with the variable bindings in the order they were
            ' requested, so the response is read by position. VbList(1) is the second Add,
            ' VbList(19) the twentieth, and so on. Inserting, removing or reordering any Add
            ' shifts every later index read below.
            request = New Pdu(PduType.Get)
            request.VbList.Add(ResourceStrings.GetString(82365051))
            request.VbList.Add(ResourceStrings.GetString(82392063))
            request.VbList.Add(ResourceStrings.GetString(82392030))
            request.VbList.Add(ResourceStrings.GetString(82391976))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82397990))
            request.VbList.Add(ResourceStrings.GetString(82398015))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82401073))
            ' Position 9, read into Toner_CapacityUnits. Positions 10 to 15 that follow are read
            ' in order as Total_paginas_mono, Total_paginas, pagecnt_A4, pagecnt_A3 and the two
            ' bar counters.
            request.VbList.Add(ResourceStrings.GetString(82365557))
            request.VbList.Add(ResourceStrings.GetString(82365784))
            request.VbList.Add(ResourceStrings.GetString(82365748))
            request.VbList.Add(ResourceStrings.GetString(82366053))
            request.VbList.Add(ResourceStrings.GetString(82366001))
            request.VbList.Add(ResourceStrings.GetString(82370249))
            request.VbList.Add(ResourceStrings.GetString(82370213))

            ' These three repeat the OID of position 9 and fill positions 16 to 18. That places
            ' the first part's name value at position 19.
            request.VbList.Add(ResourceStrings.GetString(82365557))
            request.VbList.Add(ResourceStrings.GetString(82365557))
            request.VbList.Add(ResourceStrings.GetString(82365557))

            ' From here each part takes three positions: a name value, then the divisor and then
            ' the dividend for its percentage. Black toner uses 19 to 21, cyan 22 to 24, magenta
            ' 25 to 27 and yellow 28 to 30.
            request.VbList.Add(ResourceStrings.GetString(82442369))
            request.VbList.Add(ResourceStrings.GetString(82442339))
            request.VbList.Add(ResourceStrings.GetString(82442309))
            request.VbList.Add(ResourceStrings.GetString(82442279))

            request.VbList.Add(ResourceStrings.GetString(82442745))
            request.VbList.Add(ResourceStrings.GetString(82442715))

            request.VbList.Add(ResourceStrings.GetString(82437954))
            request.VbList.Add(ResourceStrings.GetString(82437924))
            request.VbList.Add(ResourceStrings.GetString(82437894))

            request.VbList.Add(ResourceStrings.GetString(82442932))
            request.VbList.Add(ResourceStrings.GetString(82442902))

            request.VbList.Add(ResourceStrings.GetString(82442856))
            ' Positions 31 to 54 continue the triples: cyan drum 31 to 33, magenta drum 34 to 36,
            ' yellow drum 37 to 39, fuser 40 to 42, black drum 43 to 45, waste toner 46 to 48,
            ' belt cleaner 49 to 51 and second bias roll 52 to 54. The black drum is read from 43
            ' even though its block comes first among the drums.
            request.VbList.Add(ResourceStrings.GetString(82443206))
            request.VbList.Add(ResourceStrings.GetString(82443134))
            request.VbList.Add(ResourceStrings.GetString(82443088))
            request.VbList.Add(ResourceStrings.GetString(82443058))
            request.VbList.Add(ResourceStrings.GetString(82443498))
            request.VbList.Add(ResourceStrings.GetString(82443468))
            request.VbList.Add(ResourceStrings.GetString(82443438))
            request.VbList.Add(ResourceStrings.GetString(82443366))
            request.VbList.Add(ResourceStrings.GetString(82443320))
            request.VbList.Add(ResourceStrings.GetString(82443290))
            request.VbList.Add(ResourceStrings.GetString(82443730))
            request.VbList.Add(ResourceStrings.GetString(82443700))
            request.VbList.Add(ResourceStrings.GetString(82442826))
            request.VbList.Add(ResourceStrings.GetString(82442754))
            request.VbList.Add(ResourceStrings.GetString(82443236))
            request.VbList.Add(ResourceStrings.GetString(82443670))

            request.VbList.Add(ResourceStrings.GetString(82443584))
            request.VbList.Add(ResourceStrings.GetString(82443557))
            request.VbList.Add(ResourceStrings.GetString(82443526))
            request.VbList.Add(ResourceStrings.GetString(82443952))
            request.VbList.Add(ResourceStrings.GetString(82443925))

            request.VbList.Add(ResourceStrings.GetString(82400819))
            request.VbList.Add(ResourceStrings.GetString(82400788))

            request.VbList.Add(ResourceStrings.GetString(82401257))
            ' Positions 55 to 58 repeat one OID, and position 55 is the one read, for the memory
            ' line.
            request.VbList.Add(ResourceStrings.GetString(82439184))
            request.VbList.Add(ResourceStrings.GetString(82439184))
            request.VbList.Add(ResourceStrings.GetString(82439184))
            request.VbList.Add(ResourceStrings.GetString(82439184))
            ' Positions 59 and 60, the last two entries, are added together for the
            ' total-impressions line.
            request.VbList.Add(ResourceStrings.GetString(82370160))
            request.VbList.Add(ResourceStrings.GetString(82370124))

            Try
                ' Finally closes the target whether Request returns or throws, so an exception
                ' from the request still propagates to the outer catch after cleanup.
                result = target.Request(request, param)
            Finally
                target.Close()
            End Try

            _logger.TraceLog(ResourceStrings.GetString(82360904), ResourceStrings.GetString(82379712))

            ' OID_Type and ip_OidType both take this same resource string. output takes the string
            ' also used as the first argument of the progress traces, and is passed to the save
            ' routines and used in the trace keys.
            OID_Type = ResourceStrings.GetString(82364652)
            output = ResourceStrings.GetString(82360904)
            ' NetVer comes from position 1. It is a field in every report and detail line and an
            ' argument to the alert and save calls.
            NetVer = (result.Pdu.VbList(1).Value.ToString)
            Dim DeviceModel As String = (result.Pdu.VbList(3).Value.ToString)
            Dim DeviceSerial As String = (result.Pdu.VbList(4).Value.ToString)
            ' Every occurrence of a resource-string separator is removed before HexToString
            ' converts the remaining text. The next line does the same for position 6.
            Dim Portas As String = HexToString((result.Pdu.VbList(5).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty)))
            Dim MAC_ADDRESS As String = HexToString((result.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty)))
            ' Position 8 is split on ';', and its second piece is split again on ','. For "x;y,z",
            ' ConsumosTotal is {"x","y,z"} and ConsumosTotal2 is {"y","z"}, so "y" goes to
            ' SaveInventoryReport.
            Dim ConsumosTotal() As String = (result.Pdu.VbList(8).Value.ToString.Split(New Char() {";"c}))
            ' A position-8 value without a ';' gives a one-element array, so ConsumosTotal(1)
            ' throws here and the exception leaves the method before any line is built.
            Dim ConsumosTotal2() As String = ConsumosTotal(1).Split(New Char() {","c})


            _logger.TraceLog(ResourceStrings.GetString(82360904), ResourceStrings.GetString(82379703))
            'Contadores 
            Toner_CapacityUnits = (result.Pdu.VbList(9).Value.ToString)
            Total_paginas_mono = (result.Pdu.VbList(10).Value.ToString)
            Total_paginas = (result.Pdu.VbList(11).Value.ToString)

            ' Each report line is _deviceName, _deviceSerial, DataInsert and NetVer joined by the
            ' same resource string, followed by a resource-string label and the value. These three
            ' counter lines are added unconditionally once the conversions above succeed.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataInsert & ResourceStrings.GetString(82438990) & NetVer & ResourceStrings.GetString(82436922) & Toner_CapacityUnits)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataInsert & ResourceStrings.GetString(82438990) & NetVer & ResourceStrings.GetString(82443894) & Total_paginas_mono) 'tot_pgbw
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataInsert & ResourceStrings.GetString(82438990) & NetVer & ResourceStrings.GetString(82443870) & Total_paginas)
            'FECHAMENTO
            Try
                ' The whole group sits in a Try with an empty Catch. If either conversion fails,
                ' none of its six lines are added and the method carries on with the next group.
                pagecnt_A4 = (result.Pdu.VbList(12).Value.ToString)
                pagecnt_A3 = (result.Pdu.VbList(13).Value.ToString)
                ' For example, A4 300 and A3 200 give 500.
                Dim tot_pgbw_suma As Integer = pagecnt_A3 + pagecnt_A4

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataInsert & ResourceStrings.GetString(82438990) & NetVer & ResourceStrings.GetString(82380222) & pagecnt_A4)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataInsert & ResourceStrings.GetString(82438990) & NetVer & ResourceStrings.GetString(82380196) & pagecnt_A3)
                ' In VB, + binds tighter than &, so the sum is computed before concatenation: 200
                ' and 300 append "500", not "200300".
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataInsert & ResourceStrings.GetString(82438990) & NetVer & ResourceStrings.GetString(82380239) & pagecnt_A3 + pagecnt_A4)
                ' Worked example: Toner_CapacityUnits 1000, Total_paginas_mono 800, Total_paginas
                ' 600, A4 300 and A3 200 give 1000 - 500 = 500, 800 - 300 = 500 and 600 - 200 =
                ' 400. Results can be negative and are written unchanged.
                Dim pagecnt_delta_A4 As Integer = Toner_CapacityUnits - tot_pgbw_suma
                Dim pagecnt_delta_A3 As Integer = Total_paginas_mono - pagecnt_A4
                Dim pagecnt_delta_A4_color As Integer = Total_paginas - pagecnt_A3
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataInsert & ResourceStrings.GetString(82438990) & NetVer & ResourceStrings.GetString(82379870) & pagecnt_delta_A4)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataInsert & ResourceStrings.GetString(82438990) & NetVer & ResourceStrings.GetString(82380173) & pagecnt_delta_A3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataInsert & ResourceStrings.GetString(82438990) & NetVer & ResourceStrings.GetString(82380147) & pagecnt_delta_A4_color)
            Catch
            End Try
            Try
                ' Positions 14 and 15. A failed conversion drops all four lines of this group and
                ' nothing else.
                Dim pagecnt_bar_A4 As Integer = (result.Pdu.VbList(14).Value.ToString)
                Dim pagecnt_bar_A3 As Integer = (result.Pdu.VbList(15).Value.ToString)
                Dim pagecnt_bar_A4_color As Integer = pagecnt_bar_A4 + pagecnt_bar_A3
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataInsert & ResourceStrings.GetString(82438990) & NetVer & ResourceStrings.GetString(82407848) & pagecnt_bar_A4)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataInsert & ResourceStrings.GetString(82438990) & NetVer & ResourceStrings.GetString(82407824) & pagecnt_bar_A3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataInsert & ResourceStrings.GetString(82438990) & NetVer & ResourceStrings.GetString(82437526) & pagecnt_bar_A4_color)
                ' The subtraction also runs before &. With Toner_CapacityUnits 1000, bar A4 120
                ' and bar A3 80, the sum is 200 and the line ends in "800".
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataInsert & ResourceStrings.GetString(82438990) & NetVer & ResourceStrings.GetString(82437538) & Toner_CapacityUnits - pagecnt_bar_A4_color)
            Catch
            End Try
            'Total de Impressoes e Paginas Processadas
            Try
                ' CInt on each value forces numeric addition; + between two Strings would
                ' concatenate them. "1200" and "300" give 1500. A missing or non-numeric value
                ' skips only this line.
                Dim total_impressoes As Integer = CInt(result.Pdu.VbList(59).Value.ToString) + CInt(result.Pdu.VbList(60).Value.ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataInsert & ResourceStrings.GetString(82438990) & NetVer & ResourceStrings.GetString(82437485) & total_impressoes)
            Catch
            End Try
            ' Memoria
            Try
                ' Position 55 is converted on assignment, and a failure skips just this line.
                Dim memoria_disponivel As Integer = (result.Pdu.VbList(55).Value.ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataInsert & ResourceStrings.GetString(82438990) & NetVer & ResourceStrings.GetString(82381431) & memoria_disponivel)
            Catch
            End Try

            _logger.TraceLog(ResourceStrings.GetString(82360904), ResourceStrings.GetString(82379679))
            Dim ip_status As String = (result.Pdu.VbList(7).Value.ToString)
            'verificar se esta online 
            If ip_status <> ResourceStrings.GetString(82437027) AndAlso ip_status <> ResourceStrings.GetString(82437019) AndAlso ip_status <> ResourceStrings.GetString(82437011) AndAlso ip_status <> ResourceStrings.GetString(82437003) Then
                If ip_status = ResourceStrings.GetString(82436995) Then
                End If
            End If

            _logger.TraceLog(ResourceStrings.GetString(82360904), ResourceStrings.GetString(82379655))
            'RUN CARTRIDGE
            'Get Toner 1 - Black 
            Try
                ip_TonerEstoque = String.Empty
                ip_Descr = String.Empty
                ipTonerMarker = String.Empty
                ipSerialNumber = String.Empty
                ip_DeviceName = String.Empty
                TonerLevel = 0
                ' ip_Data is the _deviceSerial field, not the serial read at position 4, and it
                ' stays the same for every part below.
                ip_Data = _deviceSerial
                ip_NetVer = NetVer
                ip_OidType = ResourceStrings.GetString(82364652)
                Try
                    ' para NON COLOR 
                    aryname = (result.Pdu.VbList(19).Value.ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314))).Replace(","c, " "c).Split(New [Char]() {";"c})
                    ' String.Split always returns at least one element, so aryname(0) cannot fail.
                    ' Because commas become spaces first, "A,B;C" yields the name "A B" and the
                    ' marker "C".
                    ip_TonerEstoque = aryname(0)
                    ip_Descr = String.Empty

                    Try
                        ' A value without ';' splits into one element, so aryname(1) throws and
                        ' the marker falls back to an empty string without abandoning the part.
                        ipTonerMarker = aryname(1)
                    Catch
                        ipTonerMarker = String.Empty
                    End Try
                    ' The part-type and colour values come from _dh, and each block sets its own
                    ' pair before building its line.
                    ipSerialNumber = _dh.Toner
                    ip_DeviceName = _dh.Color_Black

                    ' Position 21 is divided by position 20 and multiplied by 100. VB's / works in
                    ' Double, so 150 over 200 gives 75, and 3 over 8 gives 37.5, which CInt rounds
                    ' to the even 38. A zero divisor yields infinity or NaN instead of a
                    ' DivideByZeroException. CInt then throws OverflowException, and the catch
                    ' logs the part without adding a line or saving. Negative raw values stay
                    ' negative: -3 over 100 gives -3.
                    TonerLevel = CInt(CInt(result.Pdu.VbList(21).Value.ToString) / CInt(result.Pdu.VbList(20).Value.ToString) * 100)
                    ' Detail fields in order are device name, serial, DataConsumo, NetVer, a page
                    ' counter, part name, marker, description (always empty here), part type,
                    ' level percent and colour. The counter differs by part: index 9 for black
                    ' toner, black and cyan drums, waste toner, belt cleaner and second bias roll;
                    ' index 11 for the other toners, magenta and yellow drums and fuser.
                    ' SaveSupplyLevel gets the same counter, so change both together.
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & ip_Data & ResourceStrings.GetString(82438990) & DataConsumo & ResourceStrings.GetString(82438990) & ip_NetVer & ResourceStrings.GetString(82438990) & Toner_CapacityUnits & ResourceStrings.GetString(82438990) & ip_TonerEstoque & ResourceStrings.GetString(82438990) & ipTonerMarker & ResourceStrings.GetString(82438990) & ip_Descr & ResourceStrings.GetString(82438990) & ipSerialNumber & ResourceStrings.GetString(82438990) & TonerLevel & ResourceStrings.GetString(82438990) & ip_DeviceName)
                    ' The detail line is added before the save, so if SaveSupplyLevel throws, the
                    ' line stays in _detailLines while the catch logs the part.
                    SaveSupplyLevel(_deviceName, ip_Data, DataConsumo, output, ip_OidType, ip_NetVer, ipSerialNumber, ip_DeviceName, ip_TonerEstoque, Toner_CapacityUnits, ipTonerMarker, TonerLevel)
                Catch ex As Exception

                    ' Three trace entries share one key built from output and ip_NetVer: the part
                    ' name with colour, then output with NetVer, then the exception message.
                    ' Nothing is rethrown, so the next part still runs.
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ResourceStrings.GetString(82438937) & ip_TonerEstoque & ResourceStrings.GetString(82414465) & ip_DeviceName)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ResourceStrings.GetString(82439418) & output & ResourceStrings.GetString(82414465) & ip_NetVer)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ex.Message)
                End Try
                ' GET LE COLOR 
                Try
                    ' Same parse as the black toner, using the cyan name at position 22.
                    aryname = (result.Pdu.VbList(22).Value.ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314))).Replace(","c, " "c). _
                                    Split(New [Char]() {";"c})
                    ip_TonerEstoque = aryname(0)
                    ip_Descr = String.Empty
                    Try
                        ipTonerMarker = aryname(1)
                    Catch
                        ipTonerMarker = String.Empty
                    End Try
                    ipSerialNumber = _dh.Toner
                    ip_DeviceName = _dh.Color_Cyan
                    ' The cyan level is position 24 over position 23, times 100.
                    TonerLevel = CInt(CInt(result.Pdu.VbList(24).Value.ToString) / CInt(result.Pdu.VbList(23).Value.ToString) * 100)

                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & ip_Data & ResourceStrings.GetString(82438990) & DataConsumo & ResourceStrings.GetString(82438990) & ip_NetVer & ResourceStrings.GetString(82438990) & Total_paginas & ResourceStrings.GetString(82438990) & ip_TonerEstoque & ResourceStrings.GetString(82438990) & ipTonerMarker & ResourceStrings.GetString(82438990) & ip_Descr & ResourceStrings.GetString(82438990) & ipSerialNumber & ResourceStrings.GetString(82438990) & TonerLevel & ResourceStrings.GetString(82438990) & ip_DeviceName)
                    SaveSupplyLevel(_deviceName, ip_Data, DataConsumo, output, ip_OidType, ip_NetVer, ipSerialNumber, ip_DeviceName, ip_TonerEstoque, Total_paginas, ipTonerMarker, TonerLevel)
                Catch ex As Exception

                    ' If the failure is in the read or split at the top of this block,
                    ' ip_TonerEstoque and ip_DeviceName still hold the black toner's values, so
                    ' the first entry names that part.
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ResourceStrings.GetString(82438937) & ip_TonerEstoque & ResourceStrings.GetString(82414465) & ip_DeviceName)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ResourceStrings.GetString(82439418) & output & ResourceStrings.GetString(82414465) & ip_NetVer)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ex.Message)
                End Try
                'Toner3 magenta
                Try
                    ' Magenta name at position 25, parsed the same way.
                    aryname = (result.Pdu.VbList(25).Value.ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314))).Replace(","c, " "c) _
                        .Split(New [Char]() {";"c})
                    ip_TonerEstoque = aryname(0)
                    ip_Descr = String.Empty
                    Try
                        ipTonerMarker = aryname(1)
                    Catch
                        ipTonerMarker = String.Empty
                    End Try
                    ipSerialNumber = _dh.Toner
                    ip_DeviceName = _dh.Color_Magenta

                    ' The magenta level is position 27 over position 26, times 100.
                    TonerLevel = CInt(CInt(result.Pdu.VbList(27).Value.ToString) / CInt(result.Pdu.VbList(26).Value.ToString) * 100)

                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & ip_Data & ResourceStrings.GetString(82438990) & DataConsumo & ResourceStrings.GetString(82438990) & ip_NetVer & ResourceStrings.GetString(82438990) & Total_paginas & ResourceStrings.GetString(82438990) & ip_TonerEstoque & ResourceStrings.GetString(82438990) & ipTonerMarker & ResourceStrings.GetString(82438990) & ip_Descr & ResourceStrings.GetString(82438990) & ipSerialNumber & ResourceStrings.GetString(82438990) & TonerLevel & ResourceStrings.GetString(82438990) & ip_DeviceName)
                    SaveSupplyLevel(_deviceName, ip_Data, DataConsumo, output, ip_OidType, ip_NetVer, ipSerialNumber, ip_DeviceName, ip_TonerEstoque, Total_paginas, ipTonerMarker, TonerLevel)
                Catch ex As Exception

                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ResourceStrings.GetString(82438937) & ip_TonerEstoque & ResourceStrings.GetString(82414465) & ip_DeviceName)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ResourceStrings.GetString(82439418) & output & ResourceStrings.GetString(82414465) & ip_NetVer)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ex.Message)
                End Try
                'Toner4 yellow
                Try
                    ' Yellow name at position 28, parsed the same way.
                    aryname = (result.Pdu.VbList(28).Value.ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314))).Replace(","c, " "c).Split(New [Char]() {";"c})
                    ip_TonerEstoque = aryname(0)
                    ip_Descr = String.Empty
                    Try
                        ipTonerMarker = aryname(1)
                    Catch
                        ipTonerMarker = String.Empty
                    End Try
                    ipSerialNumber = _dh.Toner
                    ip_DeviceName = _dh.Color_Yellow

                    ' The yellow level is position 30 over position 29, times 100.
                    TonerLevel = CInt(CInt(result.Pdu.VbList(30).Value.ToString) / CInt(result.Pdu.VbList(29).Value.ToString) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & ip_Data & ResourceStrings.GetString(82438990) & DataConsumo & ResourceStrings.GetString(82438990) & ip_NetVer & ResourceStrings.GetString(82438990) & Total_paginas & ResourceStrings.GetString(82438990) & ip_TonerEstoque & ResourceStrings.GetString(82438990) & ipTonerMarker & ResourceStrings.GetString(82438990) & ip_Descr & ResourceStrings.GetString(82438990) & ipSerialNumber & ResourceStrings.GetString(82438990) & TonerLevel & ResourceStrings.GetString(82438990) & ip_DeviceName)
                    SaveSupplyLevel(_deviceName, ip_Data, DataConsumo, output, ip_OidType, ip_NetVer, ipSerialNumber, ip_DeviceName, ip_TonerEstoque, Total_paginas, ipTonerMarker, TonerLevel)
                Catch ex As Exception

                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ResourceStrings.GetString(82438937) & ip_TonerEstoque & ResourceStrings.GetString(82414465) & ip_DeviceName)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ResourceStrings.GetString(82439418) & output & ResourceStrings.GetString(82414465) & ip_NetVer)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ex.Message)
                End Try

                'DRUM GROUP BBK
                Try
                    ' The black drum reads positions 43 to 45, not the slot that follows the
                    ' yellow toner.
                    aryname = (result.Pdu.VbList(43).Value.ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314))).Replace(","c, " "c) _
                        .Split(New [Char]() {";"c})
                    ip_TonerEstoque = aryname(0)
                    ip_Descr = String.Empty
                    ' Drum and later blocks set no marker. Only the first piece of the split is
                    ' used, so any second ';' piece is ignored.
                    ipTonerMarker = String.Empty
                    ipSerialNumber = _dh.Drum_Photoconductor
                    ip_DeviceName = _dh.Color_Black

                    ' The black drum level is position 45 over position 44, times 100.
                    TonerLevel = CInt(CInt(result.Pdu.VbList(45).Value.ToString) / CInt(result.Pdu.VbList(44).Value.ToString) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & ip_Data & ResourceStrings.GetString(82438990) & DataConsumo & ResourceStrings.GetString(82438990) & ip_NetVer & ResourceStrings.GetString(82438990) & Toner_CapacityUnits & ResourceStrings.GetString(82438990) & ip_TonerEstoque & ResourceStrings.GetString(82438990) & ipTonerMarker & ResourceStrings.GetString(82438990) & ip_Descr & ResourceStrings.GetString(82438990) & ipSerialNumber & ResourceStrings.GetString(82438990) & TonerLevel & ResourceStrings.GetString(82438990) & ip_DeviceName)
                    SaveSupplyLevel(_deviceName, ip_Data, DataConsumo, output, ip_OidType, ip_NetVer, ipSerialNumber, ip_DeviceName, ip_TonerEstoque, Toner_CapacityUnits, ipTonerMarker, TonerLevel)
                Catch ex As Exception

                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ResourceStrings.GetString(82438937) & ip_TonerEstoque & ResourceStrings.GetString(82414465) & ip_DeviceName)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ResourceStrings.GetString(82439418) & output & ResourceStrings.GetString(82414465) & ip_NetVer)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ex.Message)
                End Try
                ' drum2 cyan
                Try
                    ' Cyan drum name at position 31.
                    aryname = (result.Pdu.VbList(31).Value.ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314))).Replace(","c, " "c).Split(New [Char]() {";"c})
                    ip_TonerEstoque = aryname(0)
                    ip_Descr = String.Empty
                    ipTonerMarker = String.Empty
                    ipSerialNumber = _dh.Drum_Photoconductor
                    ip_DeviceName = _dh.Color_Cyan

                    ' The cyan drum level is position 33 over position 32, times 100.
                    TonerLevel = CInt(CInt(result.Pdu.VbList(33).Value.ToString) / CInt(result.Pdu.VbList(32).Value.ToString) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & ip_Data & ResourceStrings.GetString(82438990) & DataConsumo & ResourceStrings.GetString(82438990) & ip_NetVer & ResourceStrings.GetString(82438990) & Toner_CapacityUnits & ResourceStrings.GetString(82438990) & ip_TonerEstoque & ResourceStrings.GetString(82438990) & ipTonerMarker & ResourceStrings.GetString(82438990) & ip_Descr & ResourceStrings.GetString(82438990) & ipSerialNumber & ResourceStrings.GetString(82438990) & TonerLevel & ResourceStrings.GetString(82438990) & ip_DeviceName)
                    SaveSupplyLevel(_deviceName, ip_Data, DataConsumo, output, ip_OidType, ip_NetVer, ipSerialNumber, ip_DeviceName, ip_TonerEstoque, Toner_CapacityUnits, ipTonerMarker, TonerLevel)
                Catch ex As Exception

                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ResourceStrings.GetString(82438937) & ip_TonerEstoque & ResourceStrings.GetString(82414465) & ip_DeviceName)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ResourceStrings.GetString(82439418) & output & ResourceStrings.GetString(82414465) & ip_NetVer)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ex.Message)
                End Try
                'drum3 magenta
                Try
                    ' Magenta drum name at position 34.
                    aryname = (result.Pdu.VbList(34).Value.ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314))).Replace(","c, " "c).Split(New [Char]() {";"c})
                    ip_TonerEstoque = aryname(0)
                    ip_Descr = String.Empty
                    ipTonerMarker = String.Empty
                    ipSerialNumber = _dh.Drum_Photoconductor
                    ip_DeviceName = _dh.Color_Magenta

                    ' The magenta drum level is position 36 over position 35, times 100.
                    TonerLevel = CInt(CInt(result.Pdu.VbList(36).Value.ToString) / CInt(result.Pdu.VbList(35).Value.ToString) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & ip_Data & ResourceStrings.GetString(82438990) & DataConsumo & ResourceStrings.GetString(82438990) & ip_NetVer & ResourceStrings.GetString(82438990) & Total_paginas & ResourceStrings.GetString(82438990) & ip_TonerEstoque & ResourceStrings.GetString(82438990) & ipTonerMarker & ResourceStrings.GetString(82438990) & ip_Descr & ResourceStrings.GetString(82438990) & ipSerialNumber & ResourceStrings.GetString(82438990) & TonerLevel & ResourceStrings.GetString(82438990) & ip_DeviceName)
                    SaveSupplyLevel(_deviceName, ip_Data, DataConsumo, output, ip_OidType, ip_NetVer, ipSerialNumber, ip_DeviceName, ip_TonerEstoque, Total_paginas, ipTonerMarker, TonerLevel)
                Catch ex As Exception

                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ResourceStrings.GetString(82438937) & ip_TonerEstoque & ResourceStrings.GetString(82414465) & ip_DeviceName)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ResourceStrings.GetString(82439418) & output & ResourceStrings.GetString(82414465) & ip_NetVer)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ex.Message)
                End Try
                'drum4 yellow
                Try
                    ' Yellow drum name at position 37.
                    aryname = (result.Pdu.VbList(37).Value.ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314))).Replace(","c, " "c).Split(New [Char]() {";"c})
                    ip_TonerEstoque = aryname(0)
                    ip_Descr = String.Empty
                    ipTonerMarker = String.Empty
                    ipSerialNumber = _dh.Drum_Photoconductor
                    ip_DeviceName = _dh.Color_Yellow

                    ' The yellow drum level is position 39 over position 38, times 100.
                    TonerLevel = CInt(CInt(result.Pdu.VbList(39).Value.ToString) / CInt(result.Pdu.VbList(38).Value.ToString) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & ip_Data & ResourceStrings.GetString(82438990) & DataConsumo & ResourceStrings.GetString(82438990) & ip_NetVer & ResourceStrings.GetString(82438990) & Total_paginas & ResourceStrings.GetString(82438990) & ip_TonerEstoque & ResourceStrings.GetString(82438990) & ipTonerMarker & ResourceStrings.GetString(82438990) & ip_Descr & ResourceStrings.GetString(82438990) & ipSerialNumber & ResourceStrings.GetString(82438990) & TonerLevel & ResourceStrings.GetString(82438990) & ip_DeviceName)
                    SaveSupplyLevel(_deviceName, ip_Data, DataConsumo, output, ip_OidType, ip_NetVer, ipSerialNumber, ip_DeviceName, ip_TonerEstoque, Total_paginas, ipTonerMarker, TonerLevel)
                Catch ex As Exception

                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ResourceStrings.GetString(82438937) & ip_TonerEstoque & ResourceStrings.GetString(82414465) & ip_DeviceName)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ResourceStrings.GetString(82439418) & output & ResourceStrings.GetString(82414465) & ip_NetVer)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ex.Message)
                End Try
                'fuser
                Try
                    ' Fuser name at position 40.
                    aryname = (result.Pdu.VbList(40).Value.ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314))).Replace(","c, " "c). _
                        Split(New [Char]() {";"c})
                    ip_TonerEstoque = aryname(0)
                    ip_Descr = String.Empty
                    ipTonerMarker = String.Empty
                    ipSerialNumber = _dh.Fuser
                    ip_DeviceName = _dh.Color_Na
                    ' The fuser level is position 42 over position 41, times 100.
                    TonerLevel = CInt(CInt(result.Pdu.VbList(42).Value.ToString) / CInt(result.Pdu.VbList(41).Value.ToString) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & ip_Data & ResourceStrings.GetString(82438990) & DataConsumo & ResourceStrings.GetString(82438990) & ip_NetVer & ResourceStrings.GetString(82438990) & Total_paginas & ResourceStrings.GetString(82438990) & ip_TonerEstoque & ResourceStrings.GetString(82438990) & ipTonerMarker & ResourceStrings.GetString(82438990) & ip_Descr & ResourceStrings.GetString(82438990) & ipSerialNumber & ResourceStrings.GetString(82438990) & TonerLevel & ResourceStrings.GetString(82438990) & ip_DeviceName)
                    SaveSupplyLevel(_deviceName, ip_Data, DataConsumo, output, ip_OidType, ip_NetVer, ipSerialNumber, ip_DeviceName, ip_TonerEstoque, Total_paginas, ipTonerMarker, TonerLevel)
                Catch ex As Exception

                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ResourceStrings.GetString(82438937) & ip_TonerEstoque & ResourceStrings.GetString(82414465) & ip_DeviceName)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ResourceStrings.GetString(82439418) & output & ResourceStrings.GetString(82414465) & ip_NetVer)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ex.Message)
                End Try
                'WasteToner
                Try
                    ' Waste toner name at position 46.
                    aryname = (result.Pdu.VbList(46).Value.ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314))).Replace(","c, " "c). _
                        Split(New [Char]() {";"c})
                    ip_TonerEstoque = aryname(0)
                    ip_Descr = String.Empty
                    ipTonerMarker = String.Empty
                    ipSerialNumber = _dh.Waste_Toner
                    ip_DeviceName = _dh.Color_Na
                    ' The waste toner level is position 48 over position 47, times 100.
                    TonerLevel = CInt(CInt(result.Pdu.VbList(48).Value.ToString) / CInt(result.Pdu.VbList(47).Value.ToString) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & ip_Data & ResourceStrings.GetString(82438990) & DataConsumo & ResourceStrings.GetString(82438990) & ip_NetVer & ResourceStrings.GetString(82438990) & Toner_CapacityUnits & ResourceStrings.GetString(82438990) & ip_TonerEstoque & ResourceStrings.GetString(82438990) & ipTonerMarker & ResourceStrings.GetString(82438990) & ip_Descr & ResourceStrings.GetString(82438990) & ipSerialNumber & ResourceStrings.GetString(82438990) & TonerLevel & ResourceStrings.GetString(82438990) & ip_DeviceName)
                    SaveSupplyLevel(_deviceName, ip_Data, DataConsumo, output, ip_OidType, ip_NetVer, ipSerialNumber, ip_DeviceName, ip_TonerEstoque, Toner_CapacityUnits, ipTonerMarker, TonerLevel)
                Catch ex As Exception

                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ResourceStrings.GetString(82438937) & ip_TonerEstoque & ResourceStrings.GetString(82414465) & ip_DeviceName)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ResourceStrings.GetString(82439418) & output & ResourceStrings.GetString(82414465) & ip_NetVer)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ex.Message)
                End Try
                'xerox_transferclean
                Try
                    ' Belt cleaner name at position 49.
                    aryname = (result.Pdu.VbList(49).Value.ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314))).Replace(","c, " "c). _
                        Split(New [Char]() {";"c})
                    ip_TonerEstoque = aryname(0)
                    ip_Descr = String.Empty
                    ipTonerMarker = String.Empty
                    ipSerialNumber = _dh.Xerox_Transfer_Belt_Cleaner
                    ip_DeviceName = _dh.Color_Na
                    ' The belt cleaner level is position 51 over position 50, times 100.
                    TonerLevel = CInt(CInt(result.Pdu.VbList(51).Value.ToString) / CInt(result.Pdu.VbList(50).Value.ToString) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & ip_Data & ResourceStrings.GetString(82438990) & DataConsumo & ResourceStrings.GetString(82438990) & ip_NetVer & ResourceStrings.GetString(82438990) & Toner_CapacityUnits & ResourceStrings.GetString(82438990) & ip_TonerEstoque & ResourceStrings.GetString(82438990) & ipTonerMarker & ResourceStrings.GetString(82438990) & ip_Descr & ResourceStrings.GetString(82438990) & ipSerialNumber & ResourceStrings.GetString(82438990) & TonerLevel & ResourceStrings.GetString(82438990) & ip_DeviceName)
                    SaveSupplyLevel(_deviceName, ip_Data, DataConsumo, output, ip_OidType, ip_NetVer, ipSerialNumber, ip_DeviceName, ip_TonerEstoque, Toner_CapacityUnits, ipTonerMarker, TonerLevel)
                Catch ex As Exception

                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ResourceStrings.GetString(82438937) & ip_TonerEstoque & ResourceStrings.GetString(82414465) & ip_DeviceName)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ResourceStrings.GetString(82439418) & output & ResourceStrings.GetString(82414465) & ip_NetVer)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ex.Message)
                End Try
                'xerox_2nd_bias_transfer_roll
                Try
                    ' Second bias roll name at position 52.
                    aryname = (result.Pdu.VbList(52).Value.ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314))).Replace(","c, " "c). _
                        Split(New [Char]() {";"c})
                    ip_TonerEstoque = aryname(0)
                    ip_Descr = String.Empty
                    ipTonerMarker = String.Empty
                    ipSerialNumber = _dh.Xerox_Second_Bias_Transfer_Roll
                    ip_DeviceName = _dh.Color_Na
                    ' The second bias roll level is position 54 over position 53, times 100.
                    TonerLevel = CInt(CInt(result.Pdu.VbList(54).Value.ToString) / CInt(result.Pdu.VbList(53).Value.ToString) * 100)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & ip_Data & ResourceStrings.GetString(82438990) & DataConsumo & ResourceStrings.GetString(82438990) & ip_NetVer & ResourceStrings.GetString(82438990) & Toner_CapacityUnits & ResourceStrings.GetString(82438990) & ip_TonerEstoque & ResourceStrings.GetString(82438990) & ipTonerMarker & ResourceStrings.GetString(82438990) & ip_Descr & ResourceStrings.GetString(82438990) & ipSerialNumber & ResourceStrings.GetString(82438990) & TonerLevel & ResourceStrings.GetString(82438990) & ip_DeviceName)
                    SaveSupplyLevel(_deviceName, ip_Data, DataConsumo, output, ip_OidType, ip_NetVer, ipSerialNumber, ip_DeviceName, ip_TonerEstoque, Toner_CapacityUnits, ipTonerMarker, TonerLevel)
                Catch ex As Exception

                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ResourceStrings.GetString(82438937) & ip_TonerEstoque & ResourceStrings.GetString(82414465) & ip_DeviceName)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ResourceStrings.GetString(82439418) & output & ResourceStrings.GetString(82414465) & ip_NetVer)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & output & ResourceStrings.GetString(82413855) & ip_NetVer, ex.Message)
                End Try

            Catch
            End Try


            'Eventos
            Alertas = GetDeviceAlerts(IP_Address, Community, Version)

            ' Runs after all parts, outside the part Try blocks. It receives the position-9
            ' counter along with NetVer and the device identity fields, and its result replaces
            ' Eventos on each poll.
            Eventos = _deviceEvents.GetDeviceAlerts(IP_Address, Community, Version, NetVer, _deviceName, _deviceSerial, Toner_CapacityUnits)


            ' Grava MibsCollection - Reporte de Historico 
            Try
                ' The XML write comes first. If it throws, SaveInventoryReport is not called
                ' and the error goes to _errorLog instead.
                WriteXMLData(IP_Address, Community, Version, OID_Type, output, NetVer, DataInsert)
                ' Receives positions 3, 4, 5 and 6 as DeviceModel, DeviceSerial, Portas and
                ' MAC_ADDRESS, along with ConsumosTotal2(0) from position 8, plus the fixed
                ' Resultset and Device_Serial strings. If it throws, the report and detail lines
                ' already built stay in their lists.
                SaveInventoryReport(_deviceName, _deviceSerial, DataInsert, OID_Type, output, NetVer, ConsumosTotal2(0), DeviceSerial, String.Empty, Portas, MAC_ADDRESS, IP_Address, DeviceModel, Resultset, Device_Serial)
            Catch ex As Exception
                ' Four entries are framed by the same resource-string line before and after. The
                ' middle two are stamped with the current time in DataInsert's format, and then
                ' GravaLogError is called.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch sex As SnmpSharpNet.SnmpException
            ' Same framing as the inventory error block, with the address and the SNMP message as
            ' the stamped entries. When the request itself fails, every read below it is skipped,
            ' so _reportLines and _detailLines stay empty from the clear at the start.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82365114))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP_Address)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & sex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub


End Class
