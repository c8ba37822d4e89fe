' Polls one networked device over SNMP and turns its answers into report lines, consumable
' readings, alerts and saved inventory data. PollDeviceCounters sends one Get request for eight
' values and reads them back by position. It then makes single-value queries through QueryValueInt
' to build derived counters. It fills the class-level _reportLines list and reads the shared
' _deviceName, _deviceSerial and _dh fields, so those are expected to hold the current device
' before the call. Results flow on to QueryTonerLevels, the two alert readers, WriteXMLData and
' SaveInventoryReport, and failures are written to _errorLog and flushed with GravaLogError.
Imports TorneRo.Resources.Library
Imports TorneRo.Resources.Library.Enumeradores
Imports System.Net
Imports System.Net.Mail
Imports SnmpSharpNet
Imports System.Data.SqlClient
Imports System.Management

Partial Public Class GetData

    ''' <summary>
    ''' ip is the agent address and cl is the community string. ver picks the SNMP version by text
    ''' match, and hasSnmp3 is not read here. Only SnmpException is caught at this level, so other
    ''' errors raised outside the inner Try leave the method.
    ''' </summary>
    Private Sub PollDeviceCounters(ByVal ip As String, ByVal cl As String, ByVal ver As String, ByVal hasSnmp3 As Boolean)

        Try

            Dim Item1 As String
            Dim Item5 As Integer
            Dim org As String
            Dim Item0 As String
            Dim Item9 As Integer
            Dim snmp As Object
            Dim data As String
            Dim [date] As String
            Dim pkt As Pdu
            Dim cart As String
            Dim Item4 As String
            Dim parameters As AgentParameters
            Dim Item10 As Integer
            Dim Item11 As Integer
            Dim Item8 As Integer
            Dim Item12 As Integer
            Dim Item13 As Integer
            Dim Item14 As Integer

            ' The same community string is used for the bulk request and is also passed as cl to
            ' every follow-up query.
            Dim community As OctetString = New OctetString(cl)

            parameters = New AgentParameters(community)

            Dim serial As String = ResourceStrings.GetString(82443000)

            Dim model As String = ResourceStrings.GetString(82437233)

            [date] = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            data = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both shared lists are emptied first so lines from a previously polled device never
            ' mix with this one.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version text is upper-cased and trimmed before matching. If it matches none of
            ' the three cases, no branch runs and parameters keeps the version it was constructed
            ' with.
            Select Case ver.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)

                    parameters.Version = SnmpVersion.Ver1

                    snmp = New SnmpV1Packet()

                Case ResourceStrings.GetString(82414568)

                    parameters.Version = SnmpVersion.Ver2

                    snmp = New SnmpV2Packet()

                Case ResourceStrings.GetString(82414564)

                    parameters.Version = SnmpVersion.Ver3

                    snmp = New SnmpV3Packet()

            End Select

            Dim agent As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(ip)

            ' Standard SNMP port 161, a 2000 ms timeout and one retry, so an unreachable device
            ' costs only a few seconds before SnmpException is raised.
            Dim target As UdpTarget = New UdpTarget(agent, 161, 2000, 1)

            ' One Get request carries all eight variables, so their positions in VbList (0 to 7)
            ' are the indexes used when reading the reply.
            pkt = New Pdu(PduType.Get)
            pkt.VbList.Add(ResourceStrings.GetString(82401073))

            pkt.VbList.Add(ResourceStrings.GetString(82392063))

            pkt.VbList.Add(ResourceStrings.GetString(82391976))

            pkt.VbList.Add(ResourceStrings.GetString(82439209))

            pkt.VbList.Add(ResourceStrings.GetString(82436139))

            pkt.VbList.Add(ResourceStrings.GetString(82408234))

            pkt.VbList.Add(ResourceStrings.GetString(82436187))

            pkt.VbList.Add(ResourceStrings.GetString(82436163))
            ' Finally closes the UDP target even when Request throws. The exception then reaches
            ' the outer catch.
            Try
                snmp = target.Request(pkt, parameters)
            Finally
                target.Close()
            End Try

            org = ResourceStrings.GetString(82408263)

            ' Each value is read by late binding through a three-step property chain on the reply.
            ' The numeric argument selects the entry by its position in the request.
            Item0 = CallByName(CallByName(CallByName(snmp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim sz As String = String.Empty
            Dim Item3 As String = CallByName(CallByName(CallByName(snmp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim Item2 As String = CallByName(CallByName(CallByName(snmp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Item1 = CallByName(CallByName(CallByName(snmp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Entry 5 must convert to an integer, because it feeds the subtraction below and every
            ' QueryTonerLevels call.
            Item5 = CInt(CallByName(CallByName(CallByName(snmp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            ' Three substrings are stripped from the raw value before HexToString converts what
            ' remains. Entry 7 below is handled the same way.
            Dim Item6 As String = HexToString(CallByName(CallByName(CallByName(snmp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Item7 As String = HexToString(CallByName(CallByName(CallByName(snmp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            cart = String.Empty
            Item4 = CallByName(CallByName(CallByName(snmp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' Maps the raw value of entry 4 onto a label. An unmatched value leaves cart as
            ' String.Empty, which is what SaveInventoryReport then receives.
            Select Case Item4

                Case ResourceStrings.GetString(82437027)

                    cart = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)

                    cart = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)

                    cart = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)

                    cart = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)

                    cart = ResourceStrings.GetString(82436943)

            End Select

            ' Every report line shares the prefix device name, serial, date and entry 1, joined by
            ' the same separator, followed by a per-line label and number.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + [date] + ResourceStrings.GetString(82438990) + Item1 + ResourceStrings.GetString(82436922) + CStr(Item5))

            Item12 = 0
            Item10 = 0
            Item11 = 0
            Item9 = 0
            Item8 = 0
            Item13 = 0
            Item14 = 0

            ' Sum of three separately queried counters. Each QueryValueInt call opens its own
            ' request rather than reusing the bulk reply.
            Item8 = QueryValueInt(ip, cl, ver, ResourceStrings.GetString(82408471)) + QueryValueInt(ip, cl, ver, ResourceStrings.GetString(82409131)) + QueryValueInt(ip, cl, ver, ResourceStrings.GetString(82348271))

            ' The remainder is taken from the entry 5 total. For example, a total of 1000 with
            ' queried parts 200, 50 and 0 gives Item8 = 250 and Item9 = 750.
            Item9 = Item5 - Item8

            Item10 = QueryValueInt(ip, cl, ver, ResourceStrings.GetString(82409081)) + QueryValueInt(ip, cl, ver, ResourceStrings.GetString(82408883)) + QueryValueInt(ip, cl, ver, ResourceStrings.GetString(82409047)) + QueryValueInt(ip, cl, ver, ResourceStrings.GetString(82408997)) + QueryValueInt(ip, cl, ver, ResourceStrings.GetString(82409459)) + QueryValueInt(ip, cl, ver, ResourceStrings.GetString(82409409))

            Item11 = QueryValueInt(ip, cl, ver, ResourceStrings.GetString(82409375)) + QueryValueInt(ip, cl, ver, ResourceStrings.GetString(82408933))

            ' Combined counter: for example, Item11 = 30 and Item10 = 120 give Item12 = 150.
            Item12 = Item11 + Item10

            Item13 = QueryValueInt(ip, cl, ver, ResourceStrings.GetString(82409325))

            Item14 = QueryValueInt(ip, cl, ver, ResourceStrings.GetString(82409273))

            ' Seven counter lines follow in a fixed order, each with its own label string.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + [date] + ResourceStrings.GetString(82438990) + Item1 + ResourceStrings.GetString(82443894) + CStr(Item8))

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + [date] + ResourceStrings.GetString(82438990) + Item1 + ResourceStrings.GetString(82443870) + CStr(Item9))

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + [date] + ResourceStrings.GetString(82438990) + Item1 + ResourceStrings.GetString(82380239) + CStr(Item12))

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + [date] + ResourceStrings.GetString(82438990) + Item1 + ResourceStrings.GetString(82380222) + CStr(Item11))

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + [date] + ResourceStrings.GetString(82438990) + Item1 + ResourceStrings.GetString(82380196) + CStr(Item10))

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + [date] + ResourceStrings.GetString(82438990) + Item1 + ResourceStrings.GetString(82390642) + CStr(Item14))

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + [date] + ResourceStrings.GetString(82438990) + Item1 + ResourceStrings.GetString(82437485) + CStr(Item13))

            ' Eleven consumable queries follow. Four are toner in cyan, magenta, yellow and black,
            ' and four are drum/photoconductor in the same colours. The other three are belt,
            ' transfer unit and fuser, tagged Color_Na. Each passes three query strings plus the
            ' entry 5 total and the Item9 remainder.
            QueryTonerLevels(ip, cl, ver, data, Item5, Item9, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, Item0, org, _deviceSerial, Item1)

            QueryTonerLevels(ip, cl, ver, data, Item5, Item9, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, Item0, org, _deviceSerial, Item1)

            QueryTonerLevels(ip, cl, ver, data, Item5, Item9, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, Item0, org, _deviceSerial, Item1)

            QueryTonerLevels(ip, cl, ver, data, Item5, Item9, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, Item0, org, _deviceSerial, Item1)

            QueryTonerLevels(ip, cl, ver, data, Item5, Item9, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Cyan, Item0, org, _deviceSerial, Item1)

            QueryTonerLevels(ip, cl, ver, data, Item5, Item9, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Magenta, Item0, org, _deviceSerial, Item1)

            QueryTonerLevels(ip, cl, ver, data, Item5, Item9, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Yellow, Item0, org, _deviceSerial, Item1)

            QueryTonerLevels(ip, cl, ver, data, Item5, Item9, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Black, Item0, org, _deviceSerial, Item1)

            QueryTonerLevels(ip, cl, ver, data, Item5, Item9, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Belt, _dh.Color_Na, Item0, org, _deviceSerial, Item1)

            QueryTonerLevels(ip, cl, ver, data, Item5, Item9, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Transfer_Unit, _dh.Color_Na, Item0, org, _deviceSerial, Item1)

            QueryTonerLevels(ip, cl, ver, data, Item5, Item9, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Fuser, _dh.Color_Na, Item0, org, _deviceSerial, Item1)


            ' Device alerts are gathered twice: once by this class and once by _deviceEvents,
            ' which also receives the identity fields and the entry 5 total.
            Alertas = GetDeviceAlerts(ip, cl, ver)


            Eventos = _deviceEvents.GetDeviceAlerts(ip, cl, ver, Item1, _deviceName, _deviceSerial, Item5)

            ' The save steps have their own handler, so a failed write is logged without being
            ' mistaken for an SNMP failure.
            Try

                WriteXMLData(ip, cl, ver, org, Item0, Item1, [date])

                ' sz is still String.Empty at this point. serial and model are the resource
                ' strings read at the start, not values from the device.
                SaveInventoryReport(_deviceName, _deviceSerial, [date], org, Item0, Item1, sz, Item3, cart, Item7, Item6, ip, Item2, serial, model)

            Catch ex As Exception

                ' The error block is framed by the same separator line before and after, with a
                ' timestamped message, the ip and the exception text.
                _errorLog.Add(ResourceStrings.GetString(82438662))

                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))

                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ip)

                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)

                _errorLog.Add(ResourceStrings.GetString(82438662))

                ' Writes out the accumulated _errorLog. The exception is not rethrown, so the
                ' caller carries on with the next device.
                GravaLogError()

            End Try


        Catch ex As SnmpSharpNet.SnmpException

            ' Same block layout as the save-failure handler, but with a different message string
            ' so SNMP failures can be told apart in the log.
            _errorLog.Add(ResourceStrings.GetString(82438662))

            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82405043))

            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ip)

            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)

            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub

End Class
