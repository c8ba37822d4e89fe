' Polls one printing device over SNMP and turns its answers into report lines, supply readings,
' alerts, events and a stored inventory record. PollDevice71 first sends a single Get request for
' eight identifiers and reads the replies by position. It then makes many separate counter queries
' through QueryValueInt and derives page totals from them. Report lines go into the shared
' _reportLines list, which is emptied at the start of each poll, and supply, alert and event work
' is handed to QueryTonerLevels, GetDeviceAlerts and _deviceEvents. Storing through WriteXMLData
' and SaveInventoryReport comes last, after every query has run, and failures are written to
' _errorLog and flushed with GravaLogError.
Imports System.Data.SqlClient
Imports System.Management
Imports SnmpSharpNet
Imports System.Net
Imports System.Text
Imports System.Data.OleDb
Imports System.Net.Sockets
Imports System.ServiceProcess
Imports System
Imports System.Timers


Partial Public Class GetData

#Region "Hardcopy device mib"

    ''' <summary>
    ''' Reads the community and version as given and uses the address both for the first Get and for
    ''' every later QueryValueInt call. Only SnmpException is caught by the outer handler. Any other
    ''' exception raised before the storage block propagates to the caller, for example a failed
    ''' CInt on the total counter.
    ''' </summary>
    Private Sub PollDevice71(ByVal as400IpAddress As String, ByVal as400Community As String, ByVal as400SnmpVersion As String, ByVal writeDB As Boolean)

        ' The outer Try covers the whole poll, so an SNMP failure at any step skips every step
        ' after it.
        Try
            Dim out1 As String
            Dim out6 As String
            Dim out7 As String
            Dim out8 As String
            Dim out3 As String
            ' i is the document feeder count, which can be replaced for one device name further
            ' down. i8 holds the device total read from reply position 5, and every derived page
            ' count is computed against it.
            Dim i As Integer
            Dim i8 As Integer

            ' CONSTRUCTS PARAMETERS OBJECT
            Dim p As AgentParameters
            ' CONSTRUCTS AGENT ADDRESS OBJECT
            Dim agent As New OctetString(as400Community)
            ' CONSTRUCTS PARAMETERS OBJECT
            p = New AgentParameters(agent)

            ' Declared as Object so the V1, V2 and V3 packet types can all be read through the
            ' same late-bound CallByName calls below.
            Dim packet As Object
            Dim time As String
            Dim InternalDateTime As String
            ' These two fixed resource values are passed only to SaveInventoryReport at the end of
            ' the poll.
            Dim as400Serial As String = ResourceStrings.GetString(82443000)
            Dim remoteAdvisory As String = ResourceStrings.GetString(82437233)

            'setling time for log control
            InternalDateTime = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            ' Both stamps come from one DateTime.Now reading per call and are computed once, so
            ' every report line of this poll carries the same InternalDateTime. The error log
            ' takes a fresh time for each line it writes.
            time = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))
            ' Both lists are cleared before any query runs, so nothing from an earlier poll
            ' remains if this one fails partway.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The input is upper-cased and trimmed before comparison, so it matches a case label
            ' only when that resource text is itself upper-case with no surrounding spaces. The
            ' packet created in each branch is replaced by the result of target.Request.
            Select Case as400SnmpVersion.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    p.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    p.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    p.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet()
            End Select

            '' CONSTRUCTS TARGET INFORMATION
            Dim ipAdress As New SnmpSharpNet.IpAddress(as400IpAddress)
            ' The arguments are the agent address, UDP port 161, a 2000 ms timeout and 1 retry.
            Dim target As New UdpTarget(CType(ipAdress, System.Net.IPAddress), 161, 2000, 1)
            ''CONSTRUCTS PDU OBJECT
            Dim pdu As Pdu = New Pdu(PduType.Get)

            ''ADD VB OBJECTS

            pdu.VbList.Add(ResourceStrings.GetString(82401073))
            ' The order of these Add calls fixes the reply positions read below: the first is
            ' position 0 and the last is position 7.
            pdu.VbList.Add(ResourceStrings.GetString(82392063))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82408234))
            pdu.VbList.Add(ResourceStrings.GetString(82436187))
            pdu.VbList.Add(ResourceStrings.GetString(82436163))

            ' Close runs in Finally so the UDP socket is released even when Request throws. The
            ' SnmpException itself still reaches the outer handler.
            Try
                packet = target.Request(pdu, p)
            Finally
                target.Close()
            End Try

            ' out7 is a fixed resource value, not a reply. It travels with out8 to
            ' QueryTonerLevels, WriteXMLData and SaveInventoryReport.
            out7 = ResourceStrings.GetString(82408263)
            ' Each value is read with three nested late-bound property gets on the reply. The
            ' middle get is indexed by the reply position. Position 0 goes to out8, 3 to out3, 2
            ' to out6 and 1 to out1.
            out8 = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            Dim out9 As String = String.Empty

            ' The reads need not follow request order because each picks its position by index.
            ' Swapping an index changes which reply feeds which variable.
            out3 = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            out6 = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            out1 = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' Position 5 is converted with CInt. A non-numeric reply throws an exception that the
            ' SnmpException handler does not catch.
            i8 = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            ' Positions 6 and 7 are turned into text, three resource substrings are stripped out,
            ' and the rest is passed through HexToString. Both values are later stored only
            ' through SaveInventoryReport.
            Dim jobName As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim user As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))


            Dim state As String = String.Empty
            ' Position 4 is mapped through five fixed resource pairs. A reply that matches none of
            ' them leaves state as an empty string.
            Select Case CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                Case ResourceStrings.GetString(82437027)
                    state = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    state = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    state = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    state = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    state = ResourceStrings.GetString(82436943)
            End Select

            ' Each report line joins device name, serial, poll stamp and out1 with the separator
            ' resource 82438990, then adds a label resource and a number. This first line carries
            ' the total i8.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + InternalDateTime + ResourceStrings.GetString(82438990) + out1 + ResourceStrings.GetString(82436922) + CStr(i8))


            Dim i2 As Integer = 0
            Dim i3 As Integer = 0
            Dim i30 As Integer = 0
            Dim i10 As Integer = 0
            Dim i0 As Integer = 0
            Dim i100 As Integer = 0
            Dim i11 As Integer = 0

            ' maintaining compatibility previous version
            If _deviceName.Equals(ResourceStrings.GetString(82348032)) Then

                ' For three specific device names, i10 is the sum of five queried counters and i0
                ' is the remainder of the total. For example, i8 = 1000 with the five counters
                ' summing to 400 gives i10 = 400 and i0 = 600.
                i10 = QueryValueInt(as400IpAddress, as400Community, as400SnmpVersion, ResourceStrings.GetString(82408602)) + QueryValueInt(as400IpAddress, as400Community, as400SnmpVersion, ResourceStrings.GetString(82408829)) + QueryValueInt(as400IpAddress, as400Community, as400SnmpVersion, ResourceStrings.GetString(82408779)) + QueryValueInt(as400IpAddress, as400Community, as400SnmpVersion, ResourceStrings.GetString(82408552)) + QueryValueInt(as400IpAddress, as400Community, as400SnmpVersion, ResourceStrings.GetString(82408729))
                i0 = i8 - i10

            ElseIf _deviceName.Equals(ResourceStrings.GetString(82348543)) Then

                ' This branch uses the same five counters and subtraction as the one above, but
                ' for a second device name.
                i10 = QueryValueInt(as400IpAddress, as400Community, as400SnmpVersion, ResourceStrings.GetString(82408602)) + QueryValueInt(as400IpAddress, as400Community, as400SnmpVersion, ResourceStrings.GetString(82408829)) + QueryValueInt(as400IpAddress, as400Community, as400SnmpVersion, ResourceStrings.GetString(82408779)) + QueryValueInt(as400IpAddress, as400Community, as400SnmpVersion, ResourceStrings.GetString(82408552)) + QueryValueInt(as400IpAddress, as400Community, as400SnmpVersion, ResourceStrings.GetString(82408729))
                i0 = i8 - i10

            ElseIf _deviceName.Equals(ResourceStrings.GetString(82397177)) Then

                ' Same five counters and subtraction again, for a third name. These comparisons
                ' are case-sensitive, unlike the ToUpper checks further down.
                i10 = QueryValueInt(as400IpAddress, as400Community, as400SnmpVersion, ResourceStrings.GetString(82408602)) + QueryValueInt(as400IpAddress, as400Community, as400SnmpVersion, ResourceStrings.GetString(82408829)) + QueryValueInt(as400IpAddress, as400Community, as400SnmpVersion, ResourceStrings.GetString(82408779)) + QueryValueInt(as400IpAddress, as400Community, as400SnmpVersion, ResourceStrings.GetString(82408552)) + QueryValueInt(as400IpAddress, as400Community, as400SnmpVersion, ResourceStrings.GetString(82408729))
                i0 = i8 - i10

            Else
                'getting Input Page Count
                i0 = QueryValueInt(as400IpAddress, as400Community, as400SnmpVersion, ResourceStrings.GetString(82408471)) + QueryValueInt(as400IpAddress, as400Community, as400SnmpVersion, ResourceStrings.GetString(82409131))

                'getting Output Page Count
                i10 = i8 - i0

            End If

            ' The other device names reverse the derivation: i0 is the sum of two counters and i10
            ' is the remainder. For example, i8 = 1000 with the two counters summing to 300 gives
            ' i0 = 300 and i10 = 700. Neither branch keeps the results from going negative.
            i2 = QueryValueInt(as400IpAddress, as400Community, as400SnmpVersion, ResourceStrings.GetString(82409081)) + QueryValueInt(as400IpAddress, as400Community, as400SnmpVersion, ResourceStrings.GetString(82408883)) + QueryValueInt(as400IpAddress, as400Community, as400SnmpVersion, ResourceStrings.GetString(82409047)) + QueryValueInt(as400IpAddress, as400Community, as400SnmpVersion, ResourceStrings.GetString(82408997)) + QueryValueInt(as400IpAddress, as400Community, as400SnmpVersion, ResourceStrings.GetString(82409459)) + QueryValueInt(as400IpAddress, as400Community, as400SnmpVersion, ResourceStrings.GetString(82409409))
            ' i2 sums six counters and i3 sums two counters. These are independent of the total
            ' i8.
            i3 = QueryValueInt(as400IpAddress, as400Community, as400SnmpVersion, ResourceStrings.GetString(82409375)) + QueryValueInt(as400IpAddress, as400Community, as400SnmpVersion, ResourceStrings.GetString(82408933))

            ' i30 reports the two groups together. For example, i2 = 120 and i3 = 30 give i30 =
            ' 150.
            i30 = i3 + i2

            ' i11 and i100 are single counters, reported without any derivation.
            i11 = QueryValueInt(as400IpAddress, as400Community, as400SnmpVersion, ResourceStrings.GetString(82409325))
            i100 = QueryValueInt(as400IpAddress, as400Community, as400SnmpVersion, ResourceStrings.GetString(82409273))

            'getting document feeder page count

            i = QueryValueInt(as400IpAddress, as400Community, as400SnmpVersion, ResourceStrings.GetString(82348388))


            'scanner Pagecount
            Dim KonicaScanner As Integer = QueryValueInt(as400IpAddress, as400Community, as400SnmpVersion, ResourceStrings.GetString(82348687))

            ' For this one upper-cased name, the feeder counter read just above is replaced by a
            ' different counter. The report line at the matching check below then uses this value.
            If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82393292)) Then
                i = QueryValueInt(as400IpAddress, as400Community, as400SnmpVersion, ResourceStrings.GetString(82348143))
            End If

            ' These seven lines are written for every device in a fixed order: i0, i10, i30, i3,
            ' i2, i100, i11. Each line uses its own label resource.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + InternalDateTime + ResourceStrings.GetString(82438990) + out1 + ResourceStrings.GetString(82443894) + CStr(i0))

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + InternalDateTime + ResourceStrings.GetString(82438990) + out1 + ResourceStrings.GetString(82443870) + CStr(i10))

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + InternalDateTime + ResourceStrings.GetString(82438990) + out1 + ResourceStrings.GetString(82380239) + CStr(i30))

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + InternalDateTime + ResourceStrings.GetString(82438990) + out1 + ResourceStrings.GetString(82380222) + CStr(i3))

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + InternalDateTime + ResourceStrings.GetString(82438990) + out1 + ResourceStrings.GetString(82380196) + CStr(i2))

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + InternalDateTime + ResourceStrings.GetString(82438990) + out1 + ResourceStrings.GetString(82390642) + CStr(i100))

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + InternalDateTime + ResourceStrings.GetString(82438990) + out1 + ResourceStrings.GetString(82437485) + CStr(i11))

            ' Only this device name gets the feeder count and the scanner count as extra lines.
            ' The scanner counter is queried for every device but reported only here.
            If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82348637)) Then

                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + InternalDateTime + ResourceStrings.GetString(82438990) + out1 + ResourceStrings.GetString(82379870) + CStr(i))

                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + InternalDateTime + ResourceStrings.GetString(82438990) + out1 + ResourceStrings.GetString(82392937) + CStr(KonicaScanner))

            End If

            ' This name gets a feeder line from the replaced counter. If both name resources
            ' matched the same text, the feeder line would be written twice.
            If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82393292)) Then
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + InternalDateTime + ResourceStrings.GetString(82438990) + out1 + ResourceStrings.GetString(82379870) + CStr(i))
            End If

            'Toner
            QueryTonerLevels(as400IpAddress, as400Community, as400SnmpVersion, time, i8, i10, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, out8, out7, _deviceSerial, out1)
            ' Each call passes the same poll context (address, community, version, time stamp, i8,
            ' i10, out8, out7, serial and out1). Only the three identifier resources and the two
            ' _dh category and colour values differ between calls.
            QueryTonerLevels(as400IpAddress, as400Community, as400SnmpVersion, time, i8, i10, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, out8, out7, _deviceSerial, out1)
            QueryTonerLevels(as400IpAddress, as400Community, as400SnmpVersion, time, i8, i10, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, out8, out7, _deviceSerial, out1)
            QueryTonerLevels(as400IpAddress, as400Community, as400SnmpVersion, time, i8, i10, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, out8, out7, _deviceSerial, out1)

            'Drums 
            QueryTonerLevels(as400IpAddress, as400Community, as400SnmpVersion, time, i8, i10, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Cyan, out8, out7, _deviceSerial, out1)
            ' The four drum calls use the same arguments as the toner calls, except for their own
            ' identifier resources and the drum category.
            QueryTonerLevels(as400IpAddress, as400Community, as400SnmpVersion, time, i8, i10, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, out8, out7, _deviceSerial, out1)
            QueryTonerLevels(as400IpAddress, as400Community, as400SnmpVersion, time, i8, i10, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, out8, out7, _deviceSerial, out1)
            QueryTonerLevels(as400IpAddress, as400Community, as400SnmpVersion, time, i8, i10, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Drum_Photoconductor, _dh.Color_Black, out8, out7, _deviceSerial, out1)

            'Developer   
            QueryTonerLevels(as400IpAddress, as400Community, as400SnmpVersion, time, i8, i10, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Developer, _dh.Color_Cyan, out8, out7, _deviceSerial, out1)
            ' The four developer calls follow the same pattern, one per colour.
            QueryTonerLevels(as400IpAddress, as400Community, as400SnmpVersion, time, i8, i10, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Developer, _dh.Color_Magenta, out8, out7, _deviceSerial, out1)
            QueryTonerLevels(as400IpAddress, as400Community, as400SnmpVersion, time, i8, i10, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Developer, _dh.Color_Yellow, out8, out7, _deviceSerial, out1)
            QueryTonerLevels(as400IpAddress, as400Community, as400SnmpVersion, time, i8, i10, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Developer, _dh.Color_Black, out8, out7, _deviceSerial, out1)

            'Fuser Cartridge
            QueryTonerLevels(as400IpAddress, as400Community, as400SnmpVersion, time, i8, i10, ResourceStrings.GetString(82410064), ResourceStrings.GetString(82410037), ResourceStrings.GetString(82410006), _dh.Fuser, _dh.Color_Na, out8, out7, _deviceSerial, out1)

            'Transfer Kit
            QueryTonerLevels(as400IpAddress, as400Community, as400SnmpVersion, time, i8, i10, ResourceStrings.GetString(82410475), ResourceStrings.GetString(82410444), ResourceStrings.GetString(82410401), _dh.Image_Transfer_Kit, _dh.Color_Na, out8, out7, _deviceSerial, out1)

            'Transfer Roller
            QueryTonerLevels(as400IpAddress, as400Community, as400SnmpVersion, time, i8, i10, ResourceStrings.GetString(82410370), ResourceStrings.GetString(82410343), ResourceStrings.GetString(82410296), _dh.Transfer_Roller, _dh.Color_Na, out8, out7, _deviceSerial, out1)

            'Konica Ozone filter
            QueryTonerLevels(as400IpAddress, as400Community, as400SnmpVersion, time, i8, i10, ResourceStrings.GetString(82410269), ResourceStrings.GetString(82410750), ResourceStrings.GetString(82410707), _dh.Konica_Ozone_Filter, _dh.Color_Na, out8, out7, _deviceSerial, out1)

            'Printer Alerts
            Alertas = GetDeviceAlerts(as400IpAddress, as400Community, as400SnmpVersion)

            'Events
            Eventos = _deviceEvents.GetDeviceAlerts(as400IpAddress, as400Community, as400SnmpVersion, out1, _deviceName, _deviceSerial, i8)

            ' Storage failures are caught here so they get their own log text. If WriteXMLData
            ' throws, SaveInventoryReport is skipped for this poll.
            Try
                ' WriteXMLData runs before SaveInventoryReport and receives the same poll stamp
                ' used in the report lines. out9 is still the empty string set earlier when it
                ' reaches SaveInventoryReport.
                WriteXMLData(as400IpAddress, as400Community, as400SnmpVersion, out7, out8, out1, InternalDateTime)
                SaveInventoryReport(_deviceName, _deviceSerial, InternalDateTime, out7, out8, out1, out9, out3, state, user, jobName, as400IpAddress, out6, as400Serial, remoteAdvisory)
            Catch ex As System.Exception
                ' This block writes five entries in order: a separator, a timestamped message, the
                ' device address, the exception text and a closing separator. GravaLogError then
                ' flushes them. Exceptions of every type from the two storage calls end here, SNMP
                ' ones included.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + as400IpAddress)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' This block has the same layout as the storage error block, with a different message
            ' resource. It handles SNMP failures from the first Get and from any later step in the
            ' outer Try.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + as400IpAddress)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub
#End Region

End Class
