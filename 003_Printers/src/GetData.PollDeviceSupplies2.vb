' Polls one network device over SNMP and turns the replies into report lines and a saved inventory
' record. Each method first sends one Get request for eight identity and status values, using the
' port, timeout and version taken from its arguments. It then reads counters through QueryValueInt
' and writes labelled lines into the shared _reportLines list. Finally it collects alerts and
' events, then calls WriteXMLData and SaveInventoryReport. PollDeviceSupplies2 also sums several
' counters and queries fourteen supply levels through QueryTonerLevels, while PollDeviceStatus4
' reads three counters directly. Both methods write failures into _errorLog and then call
' GravaLogError.
Imports System.Data
Imports System.Net
Imports System.Net.Sockets

Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData
#Region "Declarations"

#End Region

#Region "Methods"


    ''' <summary>
    ''' Runs in a fixed order: the identity request, then the counters, then the supplies, then
    ''' alerts, then the save. The order matters because mAdmin and mDeviceCode are read from the
    ''' first reply and go into every later report line and helper call.
    ''' </summary>
    Private Sub PollDeviceSupplies2(ByVal hostAddress As String, ByVal community As String, ByVal version As String, ByVal flag As Boolean)
        ' Only SnmpException is caught at this level. An InvalidCastException from CInt, an index
        ' error on the reply, or an overflow in the counter sums all reach the caller with nothing
        ' written to _errorLog.
        Try

            Dim result As Object
            Dim mDeviceCode As Integer

            Dim pages1 As Integer
            Dim pages2 As Integer
            Dim pages3 As Integer
            Dim pages4 As Integer
            Dim pagesTotal As Integer
            Dim pages5 As Integer
            Dim pages6 As Integer

            '*************************************************************
            '* Initialise
            Dim communityString As New OctetString(community)

            '* Build Parameters
            Dim agentParams As New AgentParameters(communityString)
            ' sysName and sysDescription are fixed resource strings, not values read from the
            ' device. They pass unchanged to SaveInventoryReport at the end of the method.
            Dim sysName As String = ResourceStrings.GetString(82443000)
            Dim sysDescription As String = ResourceStrings.GetString(82437233)

            '* Define variables
            Dim DateTimeNow As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' DateTimeNow stamps every report line and the save. DateTimeNow2 uses a different
            ' format and is passed only to QueryTonerLevels.
            Dim DateTimeNow2 As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' _reportLines and _detailLines are class fields, so they are emptied first. This
            ' keeps lines from a device polled earlier out of this device's report.
            _reportLines.Clear()
            _detailLines.Clear()

            '* Select the SNMP Version
            Select Case version.ToUpper().Trim()
                ' The version argument is upper-cased and trimmed before the comparison, so letter
                ' case and surrounding spaces in the caller's value make no difference. If it
                ' matches none of the three strings, agentParams.Version is not set here.
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select

            '* Create a Target
            Dim agentAddress As New SnmpSharpNet.IpAddress(hostAddress)
            ' The arguments are port 161 (the standard SNMP agent port), a timeout of 2000 ms and
            ' one retry.
            Dim target As New UdpTarget(agentAddress, 161, 2000, 1)

            '* Create a SNMP PDU
            Dim requestPdu As New Pdu(PduType.Get)

            '* Add Values to check
            requestPdu.VbList.Add(ResourceStrings.GetString(82401073))
            ' SNMP returns the bindings in request order, so the reply indexes follow these Add
            ' calls: 0 mSerie, 1 mAdmin, 2 mName2, 3 mVersion, 4 mStatus, 5 mDeviceCode, 6
            ' mDescription, 7 mInstaller. Inserting or reordering an Add shifts every index read
            ' below.
            requestPdu.VbList.Add(ResourceStrings.GetString(82392063))
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82408234))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163))

            '* Send request and retrieve the response
            Try
                ' result is declared As Object, so result.Pdu.VbList below is resolved by late
                ' binding at run time. The reply returned here replaces the packet object stored
                ' by the version Select.
                result = target.Request(requestPdu, agentParams)
            Finally
                ' The Finally block closes the UDP target whether Request returns or throws. A
                ' thrown SnmpException still travels on to the outer handler.
                target.Close()
            End Try

            ' mName comes from a resource string, not from the device. mSerie is the text of
            ' binding 0.
            Dim mName As String = ResourceStrings.GetString(82408263)
            Dim mSerie As String = result.Pdu.VbList(0).Value.ToString


            ' Nothing in this method assigns mModel, so SaveInventoryReport always receives
            ' String.Empty for it.
            Dim mModel As String = String.Empty
            Dim mVersion As String = result.Pdu.VbList(3).Value.ToString
            Dim mName2 As String = result.Pdu.VbList(2).Value.ToString
            Dim mAdmin As String = result.Pdu.VbList(1).Value.ToString
            ' CInt parses the text of binding 5. Text that is not numeric throws
            ' InvalidCastException, which the SnmpException handler does not catch.
            mDeviceCode = CInt(result.Pdu.VbList(5).Value.ToString)

            ' Three fixed substrings are removed from the value's text before HexToString converts
            ' it. Binding 7 goes through the same three removals on the next line.
            Dim mDescription As String = HexToString(result.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim mInstaller As String = HexToString(result.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim mStatusID As String = String.Empty
            Dim mStatus As String = result.Pdu.VbList(4).Value.ToString

            ' Translates the status text from binding 4 into a status id. A value that matches
            ' none of the five cases leaves mStatusID empty, and the empty string is saved.
            Select Case mStatus
                Case ResourceStrings.GetString(82437027)
                    mStatusID = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    mStatusID = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    mStatusID = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    mStatusID = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    mStatusID = ResourceStrings.GetString(82436943)
            End Select


            ' Every report line shares one prefix: _deviceName, _deviceSerial, DateTimeNow and
            ' mAdmin joined by the same separator string, followed by a label string and the
            ' value. This first line carries the device code.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNow & ResourceStrings.GetString(82438990) & mAdmin & ResourceStrings.GetString(82436922) & CStr(mDeviceCode))

            '*************************************************************
            '* Set default values for queries
            pagesTotal = 0
            pages3 = 0
            pages4 = 0
            pages2 = 0
            pages1 = 0
            pages5 = 0
            pages6 = 0

            '* Get the data from the printers (Counters)
            pages1 = (QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82408471)) + QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82409131)))

            ' pages2 adds five counters. The same total is also passed to every QueryTonerLevels
            ' call below.
            pages2 = (QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82408602)) + QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82408829)) + QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82408779)) + QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82408552)) + QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82408729)))

            ' pages3 adds six counters. Each QueryValueInt call here is a separate query against
            ' the same host, community and version.
            pages3 = (QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82409081)) + QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82408883)) + QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82409047)) + QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82408997)) + QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82409459)) + QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82409409)))


            ' Each sum is an Integer. Under VB's default overflow checking, a total above
            ' Integer.MaxValue throws OverflowException rather than wrapping.
            pages4 = QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82409375)) + QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82408933))


            ' pagesTotal covers only pages4 and pages3. For example, pages4 = 1200 and pages3 =
            ' 800 give 2000; pages1 and pages2 are not included.
            pagesTotal = pages4 + pages3

            pages5 = QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82409325))
            ' pages5 and pages6 are single counters, not sums.
            pages6 = QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82409273))

            ' Seven lines are written in the order pages1, pages2, pagesTotal, pages4, pages3,
            ' pages6, pages5. Each has its own label string and the same prefix as the device-code
            ' line.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNow & ResourceStrings.GetString(82438990) & mAdmin & ResourceStrings.GetString(82443894) & CStr(pages1))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNow & ResourceStrings.GetString(82438990) & mAdmin & ResourceStrings.GetString(82443870) & CStr(pages2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNow & ResourceStrings.GetString(82438990) & mAdmin & ResourceStrings.GetString(82380239) & CStr(pagesTotal))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNow & ResourceStrings.GetString(82438990) & mAdmin & ResourceStrings.GetString(82380222) & CStr(pages4))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNow & ResourceStrings.GetString(82438990) & mAdmin & ResourceStrings.GetString(82380196) & CStr(pages3))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNow & ResourceStrings.GetString(82438990) & mAdmin & ResourceStrings.GetString(82390642) & CStr(pages6))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNow & ResourceStrings.GetString(82438990) & mAdmin & ResourceStrings.GetString(82437485) & CStr(pages5))


            ' There are fourteen QueryTonerLevels calls in all. They share the host, community,
            ' version, DateTimeNow2, mDeviceCode, pages2 and identity arguments, and differ only
            ' in the three resource strings and the two values that follow them.
            QueryTonerLevels(hostAddress, community, version, DateTimeNow2, mDeviceCode, pages2, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, mSerie, mName, _deviceSerial, mAdmin)
            QueryTonerLevels(hostAddress, community, version, DateTimeNow2, mDeviceCode, pages2, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, mSerie, mName, _deviceSerial, mAdmin)
            QueryTonerLevels(hostAddress, community, version, DateTimeNow2, mDeviceCode, pages2, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, mSerie, mName, _deviceSerial, mAdmin)
            QueryTonerLevels(hostAddress, community, version, DateTimeNow2, mDeviceCode, pages2, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, mSerie, mName, _deviceSerial, mAdmin)

            ' This group of six and the groups below use the same call shape as the first four,
            ' with different strings and values.
            QueryTonerLevels(hostAddress, community, version, DateTimeNow2, mDeviceCode, pages2, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Konica_Imaging_Unit, _dh.Color_Cyan, mSerie, mName, _deviceSerial, mAdmin)
            QueryTonerLevels(hostAddress, community, version, DateTimeNow2, mDeviceCode, pages2, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Konica_Imaging_Unit, _dh.Color_Magenta, mSerie, mName, _deviceSerial, mAdmin)
            QueryTonerLevels(hostAddress, community, version, DateTimeNow2, mDeviceCode, pages2, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Konica_Imaging_Unit, _dh.Color_Yellow, mSerie, mName, _deviceSerial, mAdmin)
            QueryTonerLevels(hostAddress, community, version, DateTimeNow2, mDeviceCode, pages2, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Black, mSerie, mName, _deviceSerial, mAdmin)
            QueryTonerLevels(hostAddress, community, version, DateTimeNow2, mDeviceCode, pages2, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Developer, _dh.Color_Black, mSerie, mName, _deviceSerial, mAdmin)
            QueryTonerLevels(hostAddress, community, version, DateTimeNow2, mDeviceCode, pages2, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Fuser, _dh.Color_Na, mSerie, mName, _deviceSerial, mAdmin)

            QueryTonerLevels(hostAddress, community, version, DateTimeNow2, mDeviceCode, pages2, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Konica_Transfer_Belt_Unit, _dh.Color_Na, mSerie, mName, _deviceSerial, mAdmin)

            QueryTonerLevels(hostAddress, community, version, DateTimeNow2, mDeviceCode, pages2, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), _dh.Transfer_Roller, _dh.Color_Na, mSerie, mName, _deviceSerial, mAdmin)
            QueryTonerLevels(hostAddress, community, version, DateTimeNow2, mDeviceCode, pages2, ResourceStrings.GetString(82410064), ResourceStrings.GetString(82410037), ResourceStrings.GetString(82410006), _dh.Konica_Ozone_Filter, _dh.Color_Na, mSerie, mName, _deviceSerial, mAdmin)
            QueryTonerLevels(hostAddress, community, version, DateTimeNow2, mDeviceCode, pages2, ResourceStrings.GetString(82410475), ResourceStrings.GetString(82410444), ResourceStrings.GetString(82410401), _dh.Konica_Toner_Filter, _dh.Color_Na, mSerie, mName, _deviceSerial, mAdmin)

            ' Alertas comes from this class's GetDeviceAlerts. Eventos comes from _deviceEvents,
            ' which also receives mAdmin, _deviceName, _deviceSerial and mDeviceCode, so both
            ' calls must run after the identity reply has been read.
            Alertas = GetDeviceAlerts(hostAddress, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, version, mAdmin, _deviceName, _deviceSerial, mDeviceCode)



            ' A save failure is logged here and the method then returns normally, not through the
            ' SNMP handler. If WriteXMLData throws, SaveInventoryReport is skipped for this device.
            Try
                WriteXMLData(hostAddress, community, version, mName, mSerie, mAdmin, DateTimeNow)
                ' The arguments mix class fields (_deviceName, _deviceSerial), values read from
                ' the device (mSerie, mAdmin, mVersion, mName2, mStatusID, mInstaller,
                ' mDescription) and fixed strings (mName, sysName, sysDescription).
                SaveInventoryReport(_deviceName, _deviceSerial, DateTimeNow, mName, mSerie, mAdmin, mModel, mVersion, mStatusID, mInstaller, mDescription, hostAddress, mName2, sysName, sysDescription)



            Catch ex As Exception
                ' The failure entry is five lines: a border string, a timestamped message, the
                ' host address, the exception message, and the border again.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) & hostAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                ' GravaLogError is called only after all five entries are in _errorLog.
                GravaLogError()

            End Try

        Catch ex As SnmpException
            ' Handles an SnmpException from Request, or one that escapes any helper call above.
            ' The entry has the same five-line shape as the save-failure block, except for the
            ' string on its second line.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) & hostAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same steps as PollDeviceSupplies2 up to the device-code line. After that it
    ''' reads three counters directly instead of summing groups, and makes no QueryTonerLevels
    ''' calls.
    ''' </summary>
    Private Sub PollDeviceStatus4(ByVal hostAddress As String, ByVal community As String, ByVal version As String, ByVal flag As Boolean)
        Try
            Dim result As Object
            Dim mDeviceCode As Integer

            '*************************************************************
            '* Initialise
            Dim communityString As New OctetString(community)

            '* Build Parameters
            Dim agentParams As New AgentParameters(communityString)
            ' Only sysName differs from PollDeviceSupplies2; sysDescription uses the same resource
            ' string.
            Dim sysName As String = ResourceStrings.GetString(82439336)
            Dim sysDescription As String = ResourceStrings.GetString(82437233)

            '* Define variables
            Dim DateTimeNow As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim DateTimeNow2 As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' These are the same shared lists, cleared so only this poll's lines remain.
            _reportLines.Clear()
            _detailLines.Clear()

            '* Select the SNMP Version
            Select Case version.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select

            '* Create a Target
            Dim agentAddress As New SnmpSharpNet.IpAddress(hostAddress)
            ' Port 161, a 2000 ms timeout and one retry, the same as in PollDeviceSupplies2.
            Dim target As New UdpTarget(agentAddress, 161, 2000, 1)

            '* Create a SNMP PDU
            Dim requestPdu As New Pdu(PduType.Get)

            '* Add Values to check
            requestPdu.VbList.Add(ResourceStrings.GetString(82401073))
            ' These are the same eight requests in the same order, so the reply indexes map to the
            ' same variables as in PollDeviceSupplies2.
            requestPdu.VbList.Add(ResourceStrings.GetString(82392063))
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82408234))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163))


            '* Send request and retrieve the response
            Try
                ' The late-bound reply replaces the version packet. The Finally block below closes
                ' the target even when Request throws.
                result = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            Dim mName As String = ResourceStrings.GetString(82408263)
            Dim mSerie As String = result.Pdu.VbList(0).Value.ToString


            Dim mModel As String = String.Empty
            Dim mVersion As String = result.Pdu.VbList(3).Value.ToString
            Dim mName2 As String = result.Pdu.VbList(2).Value.ToString
            Dim mAdmin As String = result.Pdu.VbList(1).Value.ToString
            ' Non-numeric text in binding 5 throws InvalidCastException, which escapes the
            ' SnmpException handler.
            mDeviceCode = CInt(result.Pdu.VbList(5).Value.ToString)

            Dim mDescription As String = HexToString(result.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim mInstaller As String = HexToString(result.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim mStatusID As String = String.Empty
            Dim mStatus As String = result.Pdu.VbList(4).Value.ToString


            ' Same five-way mapping as PollDeviceSupplies2; an unmatched status leaves mStatusID
            ' empty.
            Select Case mStatus
                Case ResourceStrings.GetString(82437027)
                    mStatusID = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    mStatusID = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    mStatusID = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    mStatusID = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    mStatusID = ResourceStrings.GetString(82436943)
            End Select

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNow & ResourceStrings.GetString(82438990) & mAdmin & ResourceStrings.GetString(82436922) & CStr(mDeviceCode))


            ' pagesTotal is read as one counter here rather than computed from other counters.
            Dim pagesTotal As Integer = QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82348219))
            Dim pages1 As Integer = QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82348181))
            ' pages2 reads the same resource key as pages6 in PollDeviceSupplies2, and the line
            ' written for it below uses the same label.
            Dim pages2 As Integer = QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82409273))

            ' Three lines follow the device-code line, in the order total, pages2, pages1, each
            ' with the shared prefix.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNow & ResourceStrings.GetString(82438990) & mAdmin & ResourceStrings.GetString(82380239) & CStr(pagesTotal))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNow & ResourceStrings.GetString(82438990) & mAdmin & ResourceStrings.GetString(82390642) & CStr(pages2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNow & ResourceStrings.GetString(82438990) & mAdmin & ResourceStrings.GetString(82396728) & CStr(pages1))

            ' Both alert lookups run after mAdmin and mDeviceCode are known, because the
            ' _deviceEvents call takes them as arguments.
            Alertas = GetDeviceAlerts(hostAddress, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, version, mAdmin, _deviceName, _deviceSerial, mDeviceCode)
            '*************************************************************

            Try
                ' As in PollDeviceSupplies2, a save failure is logged locally and the method
                ' returns normally. If WriteXMLData throws, SaveInventoryReport is not reached.
                WriteXMLData(hostAddress, community, version, mName, mSerie, mAdmin, DateTimeNow)
                SaveInventoryReport(_deviceName, _deviceSerial, DateTimeNow, mName, mSerie, mAdmin, mModel, mVersion, mStatusID, mInstaller, mDescription, hostAddress, mName2, sysName, sysDescription)

            Catch ex As Exception
                ' This is the same five-entry block as the save failure in PollDeviceSupplies2,
                ' followed by GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) & hostAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try
            '*************************************************************
        Catch ex As SnmpException
            ' The SNMP failure block matches PollDeviceSupplies2. It covers the identity request
            ' and any SnmpException that escapes the counter or alert calls.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) & hostAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()
        End Try
    End Sub


#End Region
End Class
