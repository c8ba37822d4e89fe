' Four routines each poll one printer over SNMP using community-string parameters and turn the
' replies into counter report lines. Each one clears the shared _reportLines list, maps
' versionText to an SNMP version and sends one Get request to port 161. It then takes an
' identifier, objOID, from the reply. The Collect pair fetch five more integers through
' QueryValueInt and derive two differences, while the Read pair take three integers straight from
' the same reply. The results then go, in a fixed order, to QueryPrinterCountersWithFallback,
' WriteXMLData and SaveInventoryReport, and finally to the two alert lookups that fill Alertas and
' Eventos. Write failures are logged and skipped, an SnmpException is logged through _errorLog and
' GravaLogError and ends the routine, and any other exception leaves the routine.
Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Declarations"

#End Region

#Region "Specific Methods"

    ''' <summary>
    ''' Reads the identifier from a two-OID Get and five integers through QueryValueInt, then
    ''' reports seven lines built from them and two derived differences. It differs from
    ''' CollectPrinterTotals only in the resource used for objVBSub, so a change made to one leaves
    ''' the two out of step unless it is repeated in the other.
    ''' </summary>
    Private Sub CollectPrinterCounters( _
            ByVal deviceIp As String, ByVal community As String, _
            ByVal versionText As String)
        ' Only SnmpException is handled by the outer Catch. Any other exception raised outside the
        ' inner write block, such as a missing-member error from CallByName, leaves this method to
        ' its caller.
        Try

            '#Region "Declarations"

            Dim objOID As String
            ' Typed Object so the reply from Request can be read late-bound through .Pdu, whatever
            ' its concrete packet class.
            Dim objResponse As Object
            Dim objPDU As Pdu
            Dim objVBSub As String
            ' Captured once, so every report line and the saved record share one timestamp even
            ' though the QueryValueInt calls happen later. The error log formats DateTime.Now
            ' afresh for each entry instead.
            Dim readDate As String
            Dim saturColor As Integer
            Dim objTarget As UdpTarget = Nothing
            Dim communityString As OctetString
            Dim agentparam As AgentParameters

            ' The community string is the only credential placed in AgentParameters; the version
            ' is set by the Select Case below.
            communityString = New OctetString(community)
            agentparam = New AgentParameters(communityString)
            Dim objIpAddress As IpAddress
            Dim objGenCompany As String
            Dim objDeviceModel As String
            ' objGenCompany and objDeviceModel are not used in the report lines; they are only
            ' passed on to SaveInventoryReport.
            objGenCompany = ResourceStrings.GetString(82443000)
            objDeviceModel = ResourceStrings.GetString(82439333)
            readDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            '#End Region

            '#Region "Init device information"
            _reportLines.Clear()
            '#End Region

            '#Region "Check SNMP Version"

            Select Case versionText.ToUpper.Trim()
                ' The input is upper-cased and trimmed before it is compared with these resource
                ' strings, so a resource value matches only input that reduces to it. If no Case
                ' matches, agentparam keeps the version it was constructed with, and objResponse
                ' stays Nothing until Request assigns it.
                Case ResourceStrings.GetString(82414588)
                    agentparam.Version = SnmpVersion.Ver1
                    objResponse = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentparam.Version = SnmpVersion.Ver2
                    objResponse = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentparam.Version = SnmpVersion.Ver3
                    objResponse = New SnmpV3Packet()
            End Select

            '#End Region

            objIpAddress = New IpAddress(deviceIp)
            ' Agent port 161, a 2000 ms timeout and one retry, so an unresponsive device is given
            ' the timeout plus one retry before Request gives up.
            objTarget = New UdpTarget(objIpAddress, 161, 2000, 1)
            objPDU = New Pdu(PduType.Get)
            ' Two OIDs go into one Get. Only the reply at index 1, which belongs to the second OID
            ' added, is read below, so the order of these two Add calls matters.
            objPDU.VbList.Add(ResourceStrings.GetString(82386066))
            objPDU.VbList.Add(ResourceStrings.GetString(82390088))
            Try
                ' Request returns the agent's reply packet. The Finally closes the UDP target
                ' whether or not Request throws, and an SnmpException still reaches the outer
                ' Catch afterwards.
                objResponse = objTarget.Request(objPDU, agentparam)
            Finally
                objTarget.Close()
            End Try
            ' objVBSub is forwarded unchanged to the fallback query, the XML writer and the
            ' inventory save.
            objVBSub = ResourceStrings.GetString(82388010)
            ' VbList is indexed from zero, so index 1 is the second varbind. CallByName reads the
            ' property named by the resource string at run time, and ToString turns it into the
            ' identifier that prefixes every report line.
            objOID = CallByName(objResponse.Pdu.VbList(1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Each of these values comes from its own QueryValueInt call with the same address,
            ' community and version, made after the target above has already been closed.
            saturColor = QueryValueInt(deviceIp, community, _
              versionText, ResourceStrings.GetString(82387596))
            Dim saturPreto As Integer = QueryValueInt(deviceIp, community, _
              versionText, ResourceStrings.GetString(82388094))
            ' Example: saturColor 1500 and saturPreto 900 give saturCino 600. If the second value
            ' is larger, the result is negative (900 - 1500 = -600), and it is reported as is.
            Dim saturCino As Integer = saturColor - saturPreto
            Dim magenColor As Integer = QueryValueInt(deviceIp, community, _
              versionText, ResourceStrings.GetString(82388052))
            Dim amareColor As Integer = QueryValueInt(deviceIp, community, _
              versionText, ResourceStrings.GetString(82387831))
            ' Same pattern on another pair: magenColor 800 and amareColor 300 give
            ' OutrosSaturColor 500.
            Dim OutrosSaturColor As Integer = _
              magenColor - amareColor
            Dim magenBlack As Integer = QueryValueInt(deviceIp, community, _
              versionText, ResourceStrings.GetString(82387648))
            ' Fixed from resources rather than read from the device, and passed to both
            ' WriteXMLData and SaveInventoryReport.
            Dim objVBShutDown As String = ResourceStrings.GetString(82390056)
            ' Each line has the form name, separator, serial, separator, readDate, separator,
            ' objOID, label, value. The label resource differs per line, and the & operator turns
            ' the Integer into text. The seven lines are appended in a fixed order after the Clear
            ' above.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & objOID & ResourceStrings.GetString(82436922) & saturColor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & objOID & ResourceStrings.GetString(82443894) & saturPreto)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & objOID & ResourceStrings.GetString(82443870) & saturCino)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & objOID & ResourceStrings.GetString(82380239) & magenColor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & objOID & ResourceStrings.GetString(82380222) & amareColor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & objOID & ResourceStrings.GetString(82380196) & OutrosSaturColor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & objOID & ResourceStrings.GetString(82437485) & magenBlack)
            ' QueryPrinterCountersWithFallback receives the derived saturCino, so it sees the
            ' subtraction result rather than a device value.
            QueryPrinterCountersWithFallback(deviceIp, community, versionText, objVBSub, objOID, saturColor, saturCino)

            ' Failures of any type in the two writes are caught and logged, and the method then
            ' goes on to the alert lookups, so a failed save does not stop Alertas and Eventos
            ' from being refreshed.
            Try
                ' WriteXMLData runs first; if it throws, SaveInventoryReport is not called for
                ' this reading.
                WriteXMLData(deviceIp, community, versionText, objVBShutDown, objVBSub, objOID, readDate)
                ' The empty strings fill positional arguments that this routine has no data for,
                ' so the argument order must keep matching SaveInventoryReport's parameter list.
                SaveInventoryReport(_deviceName, _deviceSerial, readDate, objVBShutDown, objVBSub, objOID, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, deviceIp, String.Empty, objGenCompany, objDeviceModel)

            Catch writeError As Exception
                ' The entry is bracketed by the same resource line before and after, with the
                ' timestamped message and exception text between them; GravaLogError is called
                ' only after all four lines are added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & writeError.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            '#Region "Get Alerts Information"

            Alertas = GetDeviceAlerts(deviceIp, community, versionText)
            ' The device-events lookup also receives objOID, the device identity and saturColor,
            ' the first counter read rather than a derived value.
            Eventos = _deviceEvents.GetDeviceAlerts(deviceIp, community, versionText, objOID, _deviceName, _deviceSerial, saturColor)

            '#End Region
        Catch ex As SnmpException
            ' Reached by an SnmpException from the Get or from any later call in the Try that lets
            ' one through. The entries record the device address and message, and _reportLines
            ' keeps whatever lines were added before the failure.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence as CollectPrinterCounters, differing only in the resource chosen for objVBSub.
    ''' The fallback query, XML write, inventory save and alerts therefore receive the same counters
    ''' under a different objVBSub.
    ''' </summary>
    Private Sub CollectPrinterTotals( _
            ByVal deviceIp As String, ByVal community As String, _
            ByVal versionText As String)
        ' As in CollectPrinterCounters, only SnmpException is caught at this level.
        Try

            '#Region "Declarations"

            Dim objOID As String
            Dim objResponse As Object
            Dim objPDU As Pdu
            Dim objVBSub As String
            Dim readDate As String
            Dim saturColor As Integer
            Dim objTarget As UdpTarget = Nothing
            Dim communityString As OctetString
            Dim agentparam As AgentParameters

            communityString = New OctetString(community)
            agentparam = New AgentParameters(communityString)
            Dim objIpAddress As IpAddress
            Dim objGenCompany As String
            Dim objDeviceModel As String
            objGenCompany = ResourceStrings.GetString(82443000)
            objDeviceModel = ResourceStrings.GetString(82439333)
            ' One timestamp for the whole reading, formatted with the same resource pattern the
            ' log entries use.
            readDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            '#End Region

            '#Region "Init device information"
            _reportLines.Clear()
            '#End Region

            '#Region "Check SNMP Version"

            Select Case versionText.ToUpper.Trim()
                ' Any versionText outside the three resource values falls through without a Case,
                ' leaving the version as constructed.
                Case ResourceStrings.GetString(82414588)
                    agentparam.Version = SnmpVersion.Ver1
                    objResponse = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentparam.Version = SnmpVersion.Ver2
                    objResponse = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentparam.Version = SnmpVersion.Ver3
                    objResponse = New SnmpV3Packet()
            End Select

            '#End Region

            objIpAddress = New IpAddress(deviceIp)
            ' Same port, timeout and retry as the other three routines, so a change to the polling
            ' parameters has to be made in all four.
            objTarget = New UdpTarget(objIpAddress, 161, 2000, 1)
            objPDU = New Pdu(PduType.Get)
            objPDU.VbList.Add(ResourceStrings.GetString(82386066))
            ' Both OIDs match those in CollectPrinterCounters, so both routines read the same
            ' identifier into objOID.
            objPDU.VbList.Add(ResourceStrings.GetString(82390088))
            Try
                objResponse = objTarget.Request(objPDU, agentparam)
            Finally
                objTarget.Close()
            End Try
            ' The only value that distinguishes this routine's output from CollectPrinterCounters.
            objVBSub = ResourceStrings.GetString(82387998)
            objOID = CallByName(objResponse.Pdu.VbList(1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            saturColor = QueryValueInt(deviceIp, community, _
              versionText, ResourceStrings.GetString(82387596))
            Dim saturPreto As Integer = QueryValueInt(deviceIp, community, _
              versionText, ResourceStrings.GetString(82388094))
            ' If both counters read 0, saturCino is 0 and still produces its own report line.
            Dim saturCino As Integer = saturColor - saturPreto
            Dim magenColor As Integer = QueryValueInt(deviceIp, community, _
              versionText, ResourceStrings.GetString(82388052))
            Dim amareColor As Integer = QueryValueInt(deviceIp, community, _
              versionText, ResourceStrings.GetString(82387831))
            Dim OutrosSaturColor As Integer = _
              magenColor - amareColor
            Dim magenBlack As Integer = QueryValueInt(deviceIp, community, _
              versionText, ResourceStrings.GetString(82387648))
            Dim objVBShutDown As String = ResourceStrings.GetString(82390056)
            ' The same label resources and line order as CollectPrinterCounters, so consumers of
            ' _reportLines see identical layouts from both.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & objOID & ResourceStrings.GetString(82436922) & saturColor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & objOID & ResourceStrings.GetString(82443894) & saturPreto)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & objOID & ResourceStrings.GetString(82443870) & saturCino)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & objOID & ResourceStrings.GetString(82380239) & magenColor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & objOID & ResourceStrings.GetString(82380222) & amareColor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & objOID & ResourceStrings.GetString(82380196) & OutrosSaturColor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & objOID & ResourceStrings.GetString(82437485) & magenBlack)
            ' Called before the write step, with the raw first counter and the derived difference
            ' as its two numeric arguments.
            QueryPrinterCountersWithFallback(deviceIp, community, versionText, objVBSub, objOID, saturColor, saturCino)

            Try
                WriteXMLData(deviceIp, community, versionText, objVBShutDown, objVBSub, objOID, readDate)
                SaveInventoryReport(_deviceName, _deviceSerial, readDate, objVBShutDown, objVBSub, objOID, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, deviceIp, String.Empty, objGenCompany, objDeviceModel)

            Catch writeError As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & writeError.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            '#Region "Get Alerts Information"

            Alertas = GetDeviceAlerts(deviceIp, community, versionText)
            ' Runs after the write block even when that block has logged a failure.
            Eventos = _deviceEvents.GetDeviceAlerts(deviceIp, community, versionText, objOID, _deviceName, _deviceSerial, saturColor)

            '#End Region
        Catch ex As SnmpException
            ' Nothing is rethrown, so the caller sees a normal return after an SNMP failure.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Sends a single Get for five OIDs and takes the identifier and three counts all from that one
    ''' reply, with no QueryValueInt calls. It differs from ReadPrinterSupplies only in the resource
    ''' chosen for objVBSub.
    ''' </summary>
    Private Sub ReadPrinterStatus( _
        ByVal deviceIp As String, ByVal community As String, _
        ByVal versionText As String)


        Try

            '#Region "Declarations"
            Dim objResponse As Object
            Dim objOID As String
            Dim objPDU As Pdu
            Dim readDate As String
            Dim agentparam As AgentParameters
            ' totalCount is the first report value, both numeric arguments of the fallback query
            ' and the value handed to the events lookup.
            Dim totalCount As Integer
            Dim objVBSub As String
            Dim objVBShutDown As String
            Dim communityString As OctetString
            Dim objIpAddress As IpAddress
            Dim objTarget As UdpTarget = Nothing
            Dim objGenCompany As String
            Dim objDeviceModel As String

            communityString = New OctetString(community)
            agentparam = New AgentParameters(communityString)
            ' objGenCompany comes from a different resource than in the Collect methods, and
            ' it goes only to SaveInventoryReport.
            objGenCompany = ResourceStrings.GetString(82439336)
            objDeviceModel = ResourceStrings.GetString(82439333)
            readDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            '#End Region

            '#Region "Init device information"
            _reportLines.Clear()
            '#End Region

            '#Region "Check SNMP Version"

            Select Case versionText.ToUpper.Trim()
                Case ResourceStrings.GetString(82414588)
                    agentparam.Version = SnmpVersion.Ver1
                    objResponse = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentparam.Version = SnmpVersion.Ver2
                    objResponse = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentparam.Version = SnmpVersion.Ver3
                    objResponse = New SnmpV3Packet()
            End Select

            '#End Region

            objIpAddress = New IpAddress(deviceIp)
            ' One request carries all five OIDs, so every value used later comes from a single
            ' round trip.
            objTarget = New UdpTarget(objIpAddress, 161, 2000, 1)
            objPDU = New Pdu(PduType.Get)
            ' Reply indexes 1 to 4 map, in order, to the second through fifth OIDs added here.
            ' Inserting or reordering an Add shifts which value lands in objOID, totalCount,
            ' colorCount and monoCount.
            objPDU.VbList.Add(ResourceStrings.GetString(82386066))
            objPDU.VbList.Add(ResourceStrings.GetString(82387172))
            objPDU.VbList.Add(ResourceStrings.GetString(82387072))
            objPDU.VbList.Add(ResourceStrings.GetString(82387112))
            objPDU.VbList.Add(ResourceStrings.GetString(82387970))
            Try
                objResponse = objTarget.Request(objPDU, agentparam)
            Finally
                objTarget.Close()
            End Try
            objVBSub = ResourceStrings.GetString(82388442)
            objOID = CallByName(objResponse.Pdu.VbList(1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' CInt works on the text form, e.g. "12345" becomes 12345. A non-numeric or empty text
            ' raises InvalidCastException and a value above Integer.MaxValue raises
            ' OverflowException; neither is an SnmpException, so both escape this method.
            totalCount = CInt(CallByName(objResponse.Pdu.VbList(2), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim colorCount As Integer = CInt(CallByName(objResponse.Pdu.VbList(3), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim monoCount As Integer = CInt(CallByName(objResponse.Pdu.VbList(4), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            objVBShutDown = ResourceStrings.GetString(82390056)

            ' Only three lines here, for totalCount, colorCount and monoCount. The first label
            ' resource is shared with the first line of the Collect routines.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & objOID & ResourceStrings.GetString(82436922) & totalCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & objOID & ResourceStrings.GetString(82380239) & colorCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & objOID & ResourceStrings.GetString(82437526) & monoCount)

            ' totalCount is passed for both numeric parameters, where the Collect routines pass a
            ' raw counter and a derived difference.
            QueryPrinterCountersWithFallback(deviceIp, community, versionText, objVBSub, objOID, totalCount, totalCount)

            '#Region "Insertar en DB"

            Try
                WriteXMLData(deviceIp, community, versionText, objVBShutDown, objVBSub, objOID, readDate)
                SaveInventoryReport(_deviceName, _deviceSerial, readDate, objVBShutDown, objVBSub, objOID, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, deviceIp, String.Empty, objGenCompany, objDeviceModel)

            Catch objException As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & objException.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            '#End Region

            '#Region "Get Alerts Information"

            Alertas = GetDeviceAlerts(deviceIp, community, versionText)
            ' Receives totalCount where the Collect routines pass saturColor.
            Eventos = _deviceEvents.GetDeviceAlerts(deviceIp, community, versionText, objOID, _deviceName, _deviceSerial, totalCount)

            '#End Region

        Catch ex As SnmpException

            ' The device address and exception message are logged, then GravaLogError is called;
            ' the method then returns normally.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

    ''' <summary>
    ''' Issues the same five-OID Get and produces the same three report lines as ReadPrinterStatus.
    ''' Only the objVBSub resource differs, and it carries through to the fallback query, XML write
    ''' and inventory save.
    ''' </summary>
    Private Sub ReadPrinterSupplies( _
        ByVal deviceIp As String, ByVal community As String, _
        ByVal versionText As String)


        Try

            '#Region "Declarations"
            Dim objResponse As Object
            Dim objOID As String
            Dim objPDU As Pdu
            Dim readDate As String
            Dim agentparam As AgentParameters
            Dim totalCount As Integer
            Dim objVBSub As String
            Dim objVBShutDown As String
            Dim communityString As OctetString
            Dim objIpAddress As IpAddress
            Dim objTarget As UdpTarget = Nothing
            Dim objGenCompany As String
            Dim objDeviceModel As String

            communityString = New OctetString(community)
            agentparam = New AgentParameters(communityString)
            ' Uses the same resource as ReadPrinterStatus, not the one used by the Collect
            ' routines.
            objGenCompany = ResourceStrings.GetString(82439336)
            objDeviceModel = ResourceStrings.GetString(82439333)
            readDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            '#End Region

            '#Region "Init device information"
            _reportLines.Clear()
            '#End Region

            '#Region "Check SNMP Version"

            Select Case versionText.ToUpper.Trim()
                Case ResourceStrings.GetString(82414588)
                    agentparam.Version = SnmpVersion.Ver1
                    objResponse = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentparam.Version = SnmpVersion.Ver2
                    objResponse = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentparam.Version = SnmpVersion.Ver3
                    objResponse = New SnmpV3Packet()
            End Select

            '#End Region

            objIpAddress = New IpAddress(deviceIp)
            ' Agent port, timeout and retry match the other routines.
            objTarget = New UdpTarget(objIpAddress, 161, 2000, 1)
            objPDU = New Pdu(PduType.Get)
            objPDU.VbList.Add(ResourceStrings.GetString(82386066))
            objPDU.VbList.Add(ResourceStrings.GetString(82387172))
            objPDU.VbList.Add(ResourceStrings.GetString(82387072))
            objPDU.VbList.Add(ResourceStrings.GetString(82387112))
            objPDU.VbList.Add(ResourceStrings.GetString(82387970))
            Try
                objResponse = objTarget.Request(objPDU, agentparam)
            Finally
                objTarget.Close()
            End Try
            ' The only value that distinguishes this routine's output from ReadPrinterStatus.
            objVBSub = ResourceStrings.GetString(82386774)
            objOID = CallByName(objResponse.Pdu.VbList(1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            totalCount = CInt(CallByName(objResponse.Pdu.VbList(2), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim colorCount As Integer = CInt(CallByName(objResponse.Pdu.VbList(3), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim monoCount As Integer = CInt(CallByName(objResponse.Pdu.VbList(4), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            objVBShutDown = ResourceStrings.GetString(82390056)

            ' Lines from any earlier call were dropped by the Clear at the start, so after this
            ' method _reportLines holds only these three.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & objOID & ResourceStrings.GetString(82436922) & totalCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & objOID & ResourceStrings.GetString(82380239) & colorCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & objOID & ResourceStrings.GetString(82437526) & monoCount)

            ' As in ReadPrinterStatus, the same total fills both numeric slots of the fallback
            ' query.
            QueryPrinterCountersWithFallback(deviceIp, community, versionText, objVBSub, objOID, totalCount, totalCount)

            '#Region "Insertar en DB"

            Try
                ' As in the other routines, the XML write comes first; a failure there skips the
                ' inventory save and is logged by the Catch below.
                WriteXMLData(deviceIp, community, versionText, objVBShutDown, objVBSub, objOID, readDate)
                SaveInventoryReport(_deviceName, _deviceSerial, readDate, objVBShutDown, objVBSub, objOID, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, deviceIp, String.Empty, objGenCompany, objDeviceModel)

            Catch objException As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & objException.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            '#End Region

            '#Region "Get Alerts Information"

            Alertas = GetDeviceAlerts(deviceIp, community, versionText)
            ' Alerts are refreshed even if the write block logged a failure, using totalCount as
            ' the count passed to the events lookup.
            Eventos = _deviceEvents.GetDeviceAlerts(deviceIp, community, versionText, objOID, _deviceName, _deviceSerial, totalCount)

            '#End Region

        Catch ex As SnmpException

            ' Same log layout as the other routines: a bracketing line, the timestamped message,
            ' address and error text, then the closing line before GravaLogError.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

#End Region

End Class
