' Polls one networked device over SNMP, reads a fixed set of values from a single Get response,
' and turns them into report rows, supply-level records and an inventory record. Control runs in
' stages. An SNMP request fills `result`, and its counter is compared with page counts that
' Web_Request fetches from the same address. Two consumable entries are then read from later
' positions of the response, followed by alerts, events and the XML and inventory writes. Each
' call clears and refills the class fields _reportLines and _detailLines, so rows from an earlier
' poll are discarded. Inner Try blocks keep the web and supply stages from ending the poll, while
' the outer handler catches only SnmpException and Finally closes the UDP target whenever one was
' created.
Imports System.Data.SqlClient
Imports System.Text
Imports TorneRo.Resources.Library
Imports System.Management
Imports SnmpSharpNet
Imports System.Runtime.InteropServices
Partial Public Class GetData

    ''' <summary>
    ''' address must parse as an IP address for IpAddress, community becomes the SNMP community in
    ''' every version branch, and version is compared only after upper-casing and trimming.
    ''' </summary>
    Private Sub PollDevice60(address As String, community As String, version As String, flag As Boolean)
        ' Holds a version-specific packet only until the reply from target.Request replaces it;
        ' every later value is read from that reply through late-bound CallByName lookups.
        Dim result As Object
        Dim deviceId As String
        Dim requestPdu As Pdu
        Dim readDate As String
        Dim deviceModel As String
        Dim totalCounter As Integer
        Dim statusText As String
        Dim webTotal As Integer
        Dim statusCode As String
        Dim partSerial As String
        Dim partNumber As String
        Dim percentLeft As Integer
        Dim remaining As Integer
        Dim supplyName As String
        Dim supplyColor As String
        Dim agentParams As AgentParameters
        Dim splDate As String
        Dim reportType As String
        Dim versionText As String
        Dim supplyType As String
        Dim supplyCounter As Integer
        Dim descrParts As String()
        Dim supplyParts As String()
        ' Starts as Nothing so Finally can tell whether a UDP target was ever created; if the
        ' address fails to parse, there is nothing to close.
        Dim target As UdpTarget = Nothing

        Try
            Dim communityString As OctetString = New OctetString(community)
            agentParams = New AgentParameters(communityString)
            ' Loaded before the request and passed unchanged to SaveInventoryReport at the end.
            Dim extraValue1 As String = ResourceStrings.GetString(82443000)
            Dim extraValue2 As String = ResourceStrings.GetString(82439333)

            ' readDate stamps report and inventory rows and splDate stamps supply rows; they come
            ' from separate DateTime.Now calls with different formats.
            readDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            splDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Both row buffers are class fields shared with other members of GetData, and clearing
            ' them here leaves only this poll's rows in them.
            _reportLines.Clear()
            _detailLines.Clear()

            ' If versionText matches none of the three cases, agentParams keeps the version it was
            ' constructed with and result stays unassigned until the request overwrites it.
            versionText = version.ToUpper.Trim()
            Select Case versionText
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

            Dim agentIp As New IpAddress(address)
            ' The target uses the standard SNMP port 161, a 2000 ms timeout and one retry.
            target = New UdpTarget(agentIp, 161, 2000, 1)
            ' One Get PDU carries all fourteen OIDs below, so the device answers in a single round
            ' trip. The later reads at positions 0 to 13 match the order in which these entries
            ' are added, so reordering these lines changes which value each field receives.
            requestPdu = New Pdu(PduType.Get)

            requestPdu.VbList.Add(ResourceStrings.GetString(82401073))
            requestPdu.VbList.Add(ResourceStrings.GetString(82392063))
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439184))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442826))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442754))
            requestPdu.VbList.Add(ResourceStrings.GetString(82443236))
            requestPdu.VbList.Add(ResourceStrings.GetString(82443206))
            requestPdu.VbList.Add(ResourceStrings.GetString(82443134))
            requestPdu.VbList.Add(ResourceStrings.GetString(82443088))
            result = target.Request(requestPdu, agentParams)
            reportType = ResourceStrings.GetString(82402837)
            ' Position 0 is split on ';', with part 0 becoming the model and part 1 the details
            ' passed to SaveInventoryReport. A value without a ';' makes descrParts(1) throw
            ' IndexOutOfRangeException, which the outer handler does not catch because it handles
            ' only SnmpException.
            descrParts = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString().Split(";"c)
            deviceModel = descrParts(0)
            Dim deviceDetails As String = descrParts(1)
            ' Positions 3 and 2 are taken as plain text and reach only SaveInventoryReport, while
            ' position 1 becomes deviceId, which also labels every report row and log entry.
            Dim sysField3 As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim sysField2 As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            deviceId = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' CInt on the text of position 5 throws if the device returns a non-numeric or
            ' out-of-range value. That exception is not an SnmpException, so it leaves this method
            ' after Finally runs.
            totalCounter = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            ' Three resource-defined substrings are removed from the raw text of positions 6 and 7
            ' before HexToString converts what is left; both results go to SaveInventoryReport.
            Dim hexText6 As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hexText7 As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' statusText defaults to empty, so a status code outside the five cases below is
            ' stored as an empty status.
            statusText = String.Empty
            statusCode = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                    statusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    statusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    statusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    statusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    statusText = ResourceStrings.GetString(82436943)
            End Select
            ' Every report row starts with the same name, serial, read time and deviceId prefix;
            ' only the resource text before the final number changes.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _
                   readDate & ResourceStrings.GetString(82438990) & _
                   deviceId & ResourceStrings.GetString(82436922) & _
                   totalCounter)

            ' Reset before the web stage so that a failure before the sum below leaves webTotal at
            ' 0, which selects the logging branch instead of the XML write further down.
            webTotal = 0

            Try
                ' Web_Request receives the device address wrapped in a resource prefix and suffix,
                ' plus a second argument. Its text is split on carriage returns, and element 1,
                ' the second line, is read as the count.
                Dim webCount1 As String() = Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405279)).ToString.Split(Chr(13))
                Dim webCount2 As String() = Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405230)).ToString.Split(Chr(13))
                ' For example, responses splitting into ["a", "42"] and ["b", "8"] give 42 + 8 =
                ' 50. A one-line reply throws IndexOutOfRangeException and a non-numeric line
                ' throws in CInt; either one jumps to the Catch below with webTotal still 0.
                webTotal = _
                    CInt(webCount1(1)) + _
                    CInt(webCount2(1))

                ' Gives the gap between the SNMP counter and the web total: with totalCounter 1000
                ' and webTotal 50 the row carries 950, and the value goes negative if the web
                ' total is larger.
                Dim difference As Integer = totalCounter - webTotal

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _
                   readDate & ResourceStrings.GetString(82438990) & _
                   deviceId & ResourceStrings.GetString(82443894) & _
                   difference)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _
                   readDate & ResourceStrings.GetString(82438990) & _
                   deviceId & ResourceStrings.GetString(82443870) & _
                   webTotal)

                ' webCount4 repeats the request made for webCount2, and webCount6 repeats the one
                ' for webCount1, so the two sums at the end pair fresh copies of those counts with
                ' webCount3 and webCount5.
                Dim webCount3 As String() = Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405182)).ToString.Split(Chr(13))
                Dim webCount4 As String() = Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405230)).ToString.Split(Chr(13))
                Dim webCount5 As String() = Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405133)).ToString.Split(Chr(13))
                Dim webCount6 As String() = Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405279)).ToString.Split(Chr(13))
                Dim webCount7 As String() = Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405691)).ToString.Split(Chr(13))
                Dim webCount8 As String() = Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405831)).ToString.Split(Chr(13))

                ' Each of these rows uses element 1 of its response. A failure here stops the
                ' remaining rows, but rows already added stay in _reportLines.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _
                   readDate & ResourceStrings.GetString(82438990) & _
                   deviceId & ResourceStrings.GetString(82437538) & _
                   CInt(webCount8(1)))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _
                   readDate & ResourceStrings.GetString(82438990) & _
                   deviceId & ResourceStrings.GetString(82406371) & _
                   CInt(webCount7(1)))

                ' Sums the second lines of webCount3 and webCount4; for example, 12 and 30 give
                ' 42.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _
                   readDate & ResourceStrings.GetString(82438990) & _
                   deviceId & ResourceStrings.GetString(82390642) & _
                   (CInt(webCount3(1)) + CInt(webCount4(1))))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _
                   readDate & ResourceStrings.GetString(82438990) & _
                   deviceId & ResourceStrings.GetString(82390617) & _
                   (CInt(webCount5(1)) + CInt(webCount6(1))))

            Catch ex As Exception
                ' Logs the model, address, deviceId and error message between two separator lines;
                ' the poll then continues and the supply stage still runs.
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82409691) & deviceModel)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & address)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & deviceId)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))

            End Try

            ' Only a positive web total triggers this WriteXMLData overload with both totals. A
            ' zero total, from a failure before the sum or from counts that add to 0, is logged
            ' instead.
            If webTotal > 0 Then
                WriteXMLData(address, community, version, webTotal, totalCounter, deviceModel, deviceId)
            Else
                ' When the web stage failed before the sum, this block logs again after the Catch
                ' above, so one failure produces two log blocks.
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82409640) & deviceModel)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82409572))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & address)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & deviceId)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            End If


            Try
                ' Position 8 gets a resource-defined replacement and is then split on '@', with
                ' part 0 as the part number and part 1 as the part serial. Without an '@', the
                ' index 1 access throws and the whole supply stage is skipped through the Catch at
                ' its end.
                supplyParts = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82402819), ResourceStrings.GetString(82403324)).Split("@"c)
                partSerial = supplyParts(1).Trim
                partNumber = supplyParts(0).Trim
                supplyType = ResourceStrings.GetString(82392178)
                supplyCounter = totalCounter
                ' Percent left is position 10 divided by position 9, times 100. VB '/' divides as
                ' Double and CInt rounds half to even, so 25 of 200 gives 12.5 and then 12. A zero
                ' at position 9 gives Infinity or NaN, CInt throws, and both supplies are skipped.
                percentLeft = CInt(CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                ' remaining takes the raw position-10 value when it is positive and is forced to 1
                ' otherwise, so SaveSupplyLevel never receives zero or a negative value for it.
                If CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString()) > 0 Then
                    remaining = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Else
                    remaining = 1
                End If

                '=================================================================================
                '   BELT (Correia)
                '=================================================================================

                supplyName = _dh.Belt
                ' The belt entry takes its name and colour from _dh and reuses totalCounter as its
                ' counter.
                supplyColor = _dh.Color_Na

                ' Supply rows use splDate rather than readDate and list counter, part number, part
                ' serial, type, name, percent and colour after the usual prefix.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & splDate & ResourceStrings.GetString(82438990) & _
                    deviceId & ResourceStrings.GetString(82438990) & _
                    totalCounter & ResourceStrings.GetString(82438990) & _
                    partNumber & ResourceStrings.GetString(82438990) & _
                    partSerial & ResourceStrings.GetString(82438990) & _
                    supplyType & ResourceStrings.GetString(82438990) & _
                    supplyName & ResourceStrings.GetString(82438990) & _
                    percentLeft & ResourceStrings.GetString(82438990) & _
                    supplyColor)

                ' If SaveSupplyLevel throws here, the fuser entry is never read or saved, because
                ' both entries share the surrounding Try.
                SaveSupplyLevel(_deviceName, _deviceSerial, splDate, deviceModel, reportType, deviceId, supplyName, supplyColor, partNumber, supplyCounter, remaining, partSerial, percentLeft)

                ' Replaces the part serial taken from position 8 with a value from _dh; the fuser
                ' row and record use this value, not one read from the response.
                partSerial = CStr(_dh.Spl_Serial_Doc)

                '=================================================================================
                '   FUSER (Fusor)
                '=================================================================================

                partNumber = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                ' Uses the same supply type as the belt. The fuser takes its part number from
                ' position 11, its maximum from 12 and its current level from 13, with the same
                ' percent and remaining rules as the belt.
                supplyType = ResourceStrings.GetString(82392178)
                supplyCounter = totalCounter
                percentLeft = CInt(CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                If CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString()) > 0 Then
                    remaining = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Else
                    remaining = 1
                End If
                supplyName = _dh.Fuser
                supplyColor = _dh.Color_Na

                ' The fuser row follows the belt row's column order.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & splDate & ResourceStrings.GetString(82438990) & _
                        deviceId & ResourceStrings.GetString(82438990) & _
                        totalCounter & ResourceStrings.GetString(82438990) & _
                        partNumber & ResourceStrings.GetString(82438990) & _
                        partSerial & ResourceStrings.GetString(82438990) & _
                        supplyType & ResourceStrings.GetString(82438990) & _
                        supplyName & ResourceStrings.GetString(82438990) & _
                        percentLeft & ResourceStrings.GetString(82438990) & _
                        supplyColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, splDate, deviceModel, reportType, deviceId, supplyName, supplyColor, partNumber, supplyCounter, remaining, partSerial, percentLeft)

            Catch ex As Exception
                ' A failure in either supply entry is logged once against deviceId, and the method
                ' then continues to the alerts and the final writes.
                _logger.SPL_Error(deviceId, ResourceStrings.GetString(82409526) & ex.Message)
            End Try

            ' Alertas and Eventos are assigned on every poll that reaches this point, including
            ' polls where the web or supply stage failed. Exceptions from these calls that are not
            ' SnmpException propagate to the caller.
            Alertas = GetDeviceAlerts(address, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(address, community, version, deviceId, _deviceName, _deviceSerial, totalCounter)

            ' Both writes share one Try, so if WriteXMLData throws, SaveInventoryReport is not called
            ' for this poll.
            Try
                ' This overload takes the report type, model, deviceId and read time, unlike the
                ' earlier call that takes the two totals.
                WriteXMLData(address, community, version, reportType, deviceModel, deviceId, readDate)
                ' Combines the parsed SNMP fields, the status text, the decoded hex texts and the
                ' two resource values loaded at the start into one inventory record.
                SaveInventoryReport(_deviceName, _deviceSerial, readDate, reportType, deviceModel, deviceId, deviceDetails, sysField3, statusText, hexText7, hexText6, address, sysField2, extraValue1, extraValue2)
            Catch ex As Exception
                ' The error is logged but not rethrown, so the poll ends normally after a write
                ' failure.
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82409494) & deviceModel)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & address)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & deviceId)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            End Try
        Catch ex As SnmpException
            ' An SNMP failure produces a framed block in _errorLog, then a call to GravaLogError,
            ' then a matching trace log; rows already added to the buffers stay there.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' Each _errorLog line gets its own timestamp from a fresh DateTime.Now.
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82409914))
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & address)
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
        Finally
            ' Runs on every exit path, including exceptions this method does not catch, and closes
            ' the target only if it was constructed.
            If target IsNot Nothing Then target.Close()
        End Try

    End Sub

End Class
