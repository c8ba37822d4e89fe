' Polls one networked device over SNMP and turns its answers into report lines, per-colour toner
' records, alert and event sets, XML output and an inventory report. PollSnmpDevice9 sends one GET
' for eight values and reads them back by position. It then runs more single-value queries through
' QueryValueInt to work out toner and drum figures. The shared _reportLines list is cleared at the
' start and then filled. The _deviceName and _deviceSerial fields must be set before the call, and
' any failure is appended to _errorLog and passed to GravaLogError.
Imports System.ServiceProcess
Imports TorneRo.Resources.Library
Imports System.Management

Imports SnmpSharpNet
Imports System.Data.SqlClient

Partial Public Class GetData

#Region "Variables"

#End Region

#Region "Inventory Functions for Matrix"

    ''' <summary>
    ''' Expects ipAddress to parse as an address. snmpVersion is matched against three resource
    ''' strings after being trimmed and upper-cased. Catches only SnmpException, plus any exception
    ''' from the final XML and report step; any other exception raised earlier leaves the method.
    ''' </summary>
    Private Sub PollSnmpDevice9(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal isXMLData As Boolean)

        Try

            ' The community string, not the address, becomes the OctetString that the agent
            ' parameters are built from.
            Dim agentipAddress As New OctetString(community)
            Dim aParam As New AgentParameters(agentipAddress)

            ' Both values are only handed on to SaveInventoryReport at the end.
            Dim oidBlack As String = ResourceStrings.GetString(82443000)
            Dim oidOther As String = ResourceStrings.GetString(82437233)

            ' Formatted once so every report line, the XML call and the inventory report share the
            ' same timestamp. upDateTime uses a second format and goes only to QueryTonerLevels.
            Dim pathStarData As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim upDateTime As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Clearing first keeps lines from a previously polled device out of this device's
            ' report.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Normalising case and whitespace lets inputs such as " v2c " match whichever case
            ' string they equal once trimmed and upper-cased.
            Dim snmpv As String = snmpVersion.ToUpper.Trim
            Dim result As Object = Nothing

            ' If no case matches, aParam.Version keeps whatever AgentParameters set on
            ' construction. Whatever is stored in result here is replaced by the response from
            ' target.Request.
            Select Case snmpv

                Case ResourceStrings.GetString(82414588)
                    aParam.Version = SnmpSharpNet.SnmpVersion.Ver1
                    result = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    aParam.Version = SnmpSharpNet.SnmpVersion.Ver2
                    result = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    aParam.Version = SnmpSharpNet.SnmpVersion.Ver3
                    result = New SnmpV3Packet
            End Select

            Dim peer As New SnmpSharpNet.IpAddress(ipAddress)
            ' Standard SNMP agent port 161, a 2000 ms timeout and one retry, using SnmpSharpNet's
            ' UdpTarget constructor.
            Dim target As New UdpTarget(CType(peer, System.Net.IPAddress), 161, 2000, 1)
            ' The Finally closes the UDP target whether or not Request throws. An SnmpException
            ' raised inside still reaches the outer handler.
            Try
            ' The eight variable bindings are added in a fixed order, and the reads below depend
            ' on it. Index 0 is oidDevice, 1 groupOid, 2 tonerLevelMax, 3 tonerLevelCurrent, 4
            ' deviceNameOid, 5 tonerLevelTotal, 6 tonerSerial and 7 drumSerial. Inserting or
            ' reordering an entry shifts every value.
            Dim pdu As New Pdu(PduType.[Get])

            pdu.VbList.Add(ResourceStrings.GetString(82401073))
            pdu.VbList.Add(ResourceStrings.GetString(82392063))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82408234))
            pdu.VbList.Add(ResourceStrings.GetString(82436187))
            pdu.VbList.Add(ResourceStrings.GetString(82436163))

            ' result is typed Object, so every read below goes through late-bound CallByName
            ' rather than typed members.
            result = target.Request(pdu, CType(aParam, IAgentParameters))
            Finally
                target.Close()
            End Try

            Dim snDevice As String = ResourceStrings.GetString(82408263)
            ' Each read is three chained late-bound property gets: a member of the response, an
            ' indexed member at the given position, then a member of that entry, converted to
            ' text.
            Dim oidDevice As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Dim toner As String = String.Empty
            Dim tonerLevelCurrent As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim tonerLevelMax As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim groupOid As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' CInt throws InvalidCastException if the returned text is not numeric. That exception
            ' is not an SnmpException, so it escapes this method.
            Dim tonerLevelTotal As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' Three resource-defined substrings are removed before HexToString decodes the
            ' remainder. drumSerial below is built the same way from position 7.
            Dim tonerSerial As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim drumSerial As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim deviceName As String = String.Empty
            Dim deviceNameOid As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Five known values each map to one name. Any other value leaves deviceName empty, and
            ' that empty value is what SaveInventoryReport receives.
            Select Case deviceNameOid

                Case ResourceStrings.GetString(82437027)
                    deviceName = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    deviceName = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    deviceName = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    deviceName = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    deviceName = ResourceStrings.GetString(82436943)

            End Select

            ' Report lines use the _deviceName and _deviceSerial fields set before this call, not
            ' the local deviceName found above; that local is only handed to SaveInventoryReport.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pathStarData & ResourceStrings.GetString(82438990) & groupOid & ResourceStrings.GetString(82436922) & tonerLevelTotal)

            Dim drumMaxPercent As Integer = 0
            Dim drumCurrentPercent As Integer = 0
            Dim drumTotalPercent As Integer = 0
            Dim tonerTotalPercent As Integer = 0
            Dim tonerCurrentPercent As Integer = 0
            Dim tonerMinPercent As Integer = 0
            Dim drumMinPercent As Integer = 0
            Dim tonerMaxPercent As Integer = 0

            ' String.Equals here is case-sensitive, and it throws NullReferenceException if
            ' _deviceName was never set. Each of these four branches sums the same five queried
            ' counters, in the same order, into tonerTotalPercent, then subtracts them from
            ' tonerLevelTotal. Example: with tonerLevelTotal 10000 and counters 1200, 800, 500,
            ' 300 and 200, the total is 3000 and tonerCurrentPercent is 7000.
            If _deviceName.Equals(ResourceStrings.GetString(82348032)) Then

                tonerTotalPercent = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82408602)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82408829)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82408779)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82408552)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82408729))
                tonerCurrentPercent = tonerLevelTotal - tonerTotalPercent

            ElseIf _deviceName.Equals(ResourceStrings.GetString(82348543)) Then

                tonerTotalPercent = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82408602)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82408829)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82408779)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82408552)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82408729))
                tonerCurrentPercent = tonerLevelTotal - tonerTotalPercent

            ElseIf _deviceName.Equals(ResourceStrings.GetString(82408833)) Then

                tonerTotalPercent = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82408602)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82408829)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82408779)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82408552)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82408729))
                tonerCurrentPercent = tonerLevelTotal - tonerTotalPercent

            ElseIf _deviceName.Equals(ResourceStrings.GetString(82397177)) Then

                tonerTotalPercent = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82408602)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82408829)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82408779)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82408552)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82408729))
                tonerCurrentPercent = tonerLevelTotal - tonerTotalPercent

            Else
                ' The roles swap for every other device: two queried counters form
                ' tonerCurrentPercent, and tonerTotalPercent is the remainder. Example: with
                ' 10000, 2500 and 500, current is 3000 and total is 7000.
                tonerCurrentPercent = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82408471)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82409131))
                tonerTotalPercent = tonerLevelTotal - tonerCurrentPercent
            End If

            ' tonerMaxPercent stays 0 for every other device name, and its report line is only
            ' written for this same name.
            If _deviceName.Equals(ResourceStrings.GetString(82393292)) Then

                tonerMaxPercent = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82348143))

            End If


            ' Example: with drum counters 12000 and 3000 and a maximum of 50000,
            ' drumCurrentPercent is 35000. No clamping is applied, so counters above the maximum
            ' give a negative value.
            drumTotalPercent = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82409375)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82408933))
            drumMaxPercent = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82408518))
            drumCurrentPercent = drumMaxPercent - drumTotalPercent
            tonerMinPercent = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82409325))
            drumMinPercent = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82409273))

            ' Every report line shares the prefix name, serial, timestamp and groupOid joined by
            ' the same separator, followed by a label string and a value. The lines appear in this
            ' order: the raw total, toner current, toner total, drum max, drum total, drum
            ' current, the optional toner max, drum min and toner min.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pathStarData & ResourceStrings.GetString(82438990) & groupOid & ResourceStrings.GetString(82443894) & tonerCurrentPercent)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pathStarData & ResourceStrings.GetString(82438990) & groupOid & ResourceStrings.GetString(82443870) & tonerTotalPercent)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pathStarData & ResourceStrings.GetString(82438990) & groupOid & ResourceStrings.GetString(82380239) & drumMaxPercent)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pathStarData & ResourceStrings.GetString(82438990) & groupOid & ResourceStrings.GetString(82380222) & drumTotalPercent)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pathStarData & ResourceStrings.GetString(82438990) & groupOid & ResourceStrings.GetString(82380196) & drumCurrentPercent)
            If _deviceName.Equals(ResourceStrings.GetString(82393292)) Then
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pathStarData & ResourceStrings.GetString(82438990) & groupOid & ResourceStrings.GetString(82379870) & tonerMaxPercent)
            End If
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pathStarData & ResourceStrings.GetString(82438990) & groupOid & ResourceStrings.GetString(82390642) & drumMinPercent)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pathStarData & ResourceStrings.GetString(82438990) & groupOid & ResourceStrings.GetString(82437485) & tonerMinPercent)

            ' One call per colour: cyan, magenta, yellow, then black. Each call gets its own three
            ' resource strings and colour field, but all four share tonerLevelTotal and the
            ' tonerTotalPercent worked out above.
            QueryTonerLevels(ipAddress, community, snmpVersion, upDateTime, tonerLevelTotal, tonerTotalPercent, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, oidDevice, snDevice, _deviceSerial, groupOid)
            QueryTonerLevels(ipAddress, community, snmpVersion, upDateTime, tonerLevelTotal, tonerTotalPercent, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, oidDevice, snDevice, _deviceSerial, groupOid)
            QueryTonerLevels(ipAddress, community, snmpVersion, upDateTime, tonerLevelTotal, tonerTotalPercent, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, oidDevice, snDevice, _deviceSerial, groupOid)
            QueryTonerLevels(ipAddress, community, snmpVersion, upDateTime, tonerLevelTotal, tonerTotalPercent, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, oidDevice, snDevice, _deviceSerial, groupOid)

            ' The first call takes only the connection details. The second also receives groupOid,
            ' the device identity fields and tonerLevelTotal.
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)

            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, groupOid, _deviceName, _deviceSerial, tonerLevelTotal)

            ' This inner handler catches every exception type, so a failure here is logged and
            ' does not propagate. If WriteXMLData throws, SaveInventoryReport is skipped.
            Try

                WriteXMLData(ipAddress, community, snmpVersion, snDevice, oidDevice, groupOid, pathStarData)


                ' Receives both the _deviceName field and the local deviceName chosen from
                ' deviceNameOid, together with the raw level strings from the GET.
                SaveInventoryReport(_deviceName, _deviceSerial, pathStarData, snDevice, oidDevice, groupOid, toner, tonerLevelCurrent, deviceName, drumSerial, tonerSerial, ipAddress, tonerLevelMax, oidBlack, oidOther)

            Catch ex As Exception

                ' Writes a five-entry block: a separator, a timestamped message, the timestamped
                ' address, the timestamped exception text and a closing separator. The outer
                ' handler writes the same shape with a different message string.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch ex As SnmpException

            ' Reached by an SnmpException from anywhere in the method, including Request, after
            ' the Finally has already closed the target. Report lines added before the failure
            ' stay in _reportLines.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

#End Region

End Class
