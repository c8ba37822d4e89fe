' Polls printers over SNMP with one Get request per attempt and turns the replies into delimited
' text lines and saved records. CollectDeviceStatus clears _reportLines, reads identity and page
' counters, and writes three counter lines. It then passes the address and credentials to
' QueryPrinterCountersWithFallback, which reads a status and a supply level, appends a line to
' _detailLines and calls SaveSupplyLevel. QueryPrinterCounters does the same supply work with OIDs
' supplied by the caller. Each call builds its own AgentParameters and UdpTarget; what the methods
' share is the _deviceName and _deviceSerial fields that prefix every line and the lists they
' append to.
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Reads three caller-supplied OIDs in one Get: onoff gives the status text, cabecalho the
    ''' divisor and hostname the dividend of the level percentage. Any failure, including a zero
    ''' divisor, is only traced through _logger.
    ''' </summary>
    Private Sub QueryPrinterCounters(ByVal ipaddress As String, ByVal community As String, ByVal version As String, ByVal TCP As String, ByVal serialprinter As String, ByVal idusuario As Int32, ByVal onoff As String, ByVal cabecalho As String, ByVal hostname As String, ByVal usuario As String, ByVal esta As String)
        Try
            Dim communityName As New OctetString(community)

            ' Define agent parameters class
            Dim agentParams As New AgentParameters(communityName)

            ' Taken before the request, so the line and the saved record carry the time the poll
            ' started.
            Dim timestamp = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Uppercasing and trimming make case and surrounding spaces in the caller's value
            ' irrelevant. A value that matches none of the three cases leaves the version the
            ' AgentParameters constructor set.
            Dim snmpVersion = version.ToUpper.Trim
            ' Declared As Object, so response.Pdu below is resolved late-bound at run time. The
            ' packet created in each branch is replaced by the result of Request.
            Dim response As Object
            Select Case snmpVersion
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = _
                       SnmpSharpNet.SnmpVersion.Ver1
                    response = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = _
                     SnmpSharpNet.SnmpVersion.Ver2
                    response = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = _
                     SnmpSharpNet.SnmpVersion.Ver3
                    response = New SnmpV3Packet
            End Select
            Dim agentAddress As New IpAddress(ipaddress)
            ' Port 161, a 2000 ms timeout and one retry, so an unreachable device holds the caller
            ' for about the timeout on each attempt.
            Dim target As New UdpTarget(agentAddress, 161, 2000, 1)
            Dim request As New Pdu(PduType.Get)
            ' Order matters because replies are read back by index: 0 is status, 1 the divisor, 2
            ' the dividend.
            request.VbList.Add(onoff)
            request.VbList.Add(cabecalho)
            request.VbList.Add(hostname)
            Try
                response = target.Request(request, agentParams)
            Finally
                ' Closing in Finally releases the socket even when Request throws; that exception
                ' then reaches the outer Catch.
                target.Close()
            End Try

            Dim statusText = response.Pdu.VbList(0).Value.ToString()
            Dim detailText As String = String.Empty
            Dim stateText As String = esta
            Dim userText As String = usuario
            Dim noteText As String = String.Empty
            ' VB's / divides as Double and CInt rounds half to even. For example, 37 over 80 gives
            ' 46.25, stored as 46, and 1 over 8 gives 12.5, stored as 12. A zero divisor yields
            ' infinity or NaN, which CInt rejects with an OverflowException.
            Dim percentage As Integer = CInt((CInt(response.Pdu.VbList(2).Value.ToString) / CInt(response.Pdu.VbList(1).Value.ToString)) * 100)

            ' Eleven fields joined by one separator resource: name, serial, timestamp,
            ' serialprinter, idusuario, status, two empty fields, usuario, percentage, esta. All
            ' three builders in this file use these positions, so reordering one makes its lines
            ' differ from the others.
            _detailLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + serialprinter + ResourceStrings.GetString(82438990) + CStr(idusuario) + ResourceStrings.GetString(82438990) + statusText + ResourceStrings.GetString(82438990) + detailText + ResourceStrings.GetString(82438990) + noteText + ResourceStrings.GetString(82438990) + userText + ResourceStrings.GetString(82438990) + CStr(percentage) + ResourceStrings.GetString(82438990) + stateText)
            ' TCP goes to the save but not into the line. The save takes supply and color before
            ' status, an order that differs from the line.
            Me.SaveSupplyLevel(Me._deviceName, Me._deviceSerial, timestamp, TCP, ResourceStrings.GetString(82390056), serialprinter, userText, stateText, statusText, idusuario, detailText, percentage)

        Catch ex As Exception

            ' If the failure comes from SaveSupplyLevel, the line added just before it stays in
            ' _detailLines.
            Me._logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82391003) & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Does the same poll as QueryPrinterCounters with fixed OIDs and black-toner labels, and makes
    ''' a second attempt if anything in the first throws. In the shown caller, TCP receives the
    ''' description, serialprinter the model and idusuario the total page count.
    ''' </summary>
    Private Sub QueryPrinterCountersWithFallback(ByVal ipaddress As String, ByVal community As String, ByVal version As String, ByVal TCP As String, ByVal serialprinter As String, ByVal idusuario As Int32, ByVal esta As Int32)
        Try
            Dim communityName As New OctetString(community)
            Dim agentParams As New AgentParameters(communityName)
            Dim timestamp = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim snmpVersion = version.ToUpper.Trim
            Dim response As Object
            Select Case snmpVersion
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = _
                       SnmpSharpNet.SnmpVersion.Ver1
                    response = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = _
                     SnmpSharpNet.SnmpVersion.Ver2
                    response = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = _
                     SnmpSharpNet.SnmpVersion.Ver3
                    response = New SnmpV3Packet
            End Select
            Dim agentAddress As New IpAddress(ipaddress)
            Dim target As New UdpTarget(agentAddress, 161, 2000, 1)
            Dim request As New Pdu(PduType.Get)
            ' Index 0 is status, 1 the divisor and 2 the dividend, as in QueryPrinterCounters. The
            ' fallback request below reuses only the first and third OIDs.
            request.VbList.Add(ResourceStrings.GetString(82442369))
            request.VbList.Add(ResourceStrings.GetString(82442339))
            request.VbList.Add(ResourceStrings.GetString(82442309))
            Try
                response = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try
            Dim statusText = response.Pdu.VbList(0).Value.ToString()
            Dim detailText As String = String.Empty
            ' Color and supply labels come from _dh rather than from parameters, so every line
            ' this method writes carries the same two labels.
            Dim colorText As String = _dh.Color_Black
            Dim supplyText As String = _dh.Toner
            Dim noteText As String = String.Empty
            Dim percentage As Integer = CInt((CInt(response.Pdu.VbList(2).Value.ToString) / CInt(response.Pdu.VbList(1).Value.ToString)) * 100)

            _detailLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + serialprinter + ResourceStrings.GetString(82438990) + CStr(idusuario) + ResourceStrings.GetString(82438990) + statusText + ResourceStrings.GetString(82438990) + detailText + ResourceStrings.GetString(82438990) + noteText + ResourceStrings.GetString(82438990) + supplyText + ResourceStrings.GetString(82438990) + CStr(percentage) + ResourceStrings.GetString(82438990) + colorText)
            Me.SaveSupplyLevel(Me._deviceName, Me._deviceSerial, timestamp, TCP, ResourceStrings.GetString(82390056), serialprinter, supplyText, colorText, statusText, idusuario, detailText, percentage)

        Catch ex As Exception

            ' The fallback repeats the setup with a fresh timestamp and asks only for status and
            ' the level OID. Because the divisor is dropped, a failure tied to it, such as a zero
            ' value, no longer prevents a line from being written.
            Try
                Dim fallbackCommunity As New OctetString(community)
                Dim fallbackParams As New AgentParameters(fallbackCommunity)
                Dim fallbackTimestamp = Format(DateTime.Now, ResourceStrings.GetString(82413824))
                Dim fallbackVersion = version.ToUpper.Trim
                Dim fallbackResponse As Object
                Select Case fallbackVersion
                    Case ResourceStrings.GetString(82414588)
                        fallbackParams.Version = _
                           SnmpVersion.Ver1
                        fallbackResponse = New SnmpV1Packet
                    Case ResourceStrings.GetString(82414568)
                        fallbackParams.Version = _
                         SnmpVersion.Ver2
                        fallbackResponse = New SnmpV2Packet
                    Case ResourceStrings.GetString(82414564)
                        fallbackParams.Version = _
                         SnmpVersion.Ver3
                        fallbackResponse = New SnmpV3Packet
                End Select
                Dim fallbackAddress As New IpAddress(ipaddress)
                Dim fallbackTarget As New UdpTarget(fallbackAddress, 161, 2000, 1)
                Dim fallbackRequest As New Pdu(PduType.Get)
                fallbackRequest.VbList.Add(ResourceStrings.GetString(82442369))
                ' This is the dividend OID from the first request, so VbList(1) below holds the
                ' raw level.
                fallbackRequest.VbList.Add(ResourceStrings.GetString(82442309))
                Try
                    fallbackResponse = fallbackTarget.Request(fallbackRequest, fallbackParams)
                Finally
                    fallbackTarget.Close()
                End Try
                Dim fallbackStatus = fallbackResponse.Pdu.VbList(0).Value.ToString()
                Dim fallbackDetail As String = String.Empty
                Dim fallbackColor As String = _dh.Color_Black
                Dim fallbackSupply As String = _dh.Toner
                Dim fallbackNote As String = String.Empty
                ' No division here. A raw reply of 40 is stored as 40, where the first attempt
                ' with a divisor of 80 would have stored 50.
                Dim fallbackLevel As Integer = CInt(fallbackResponse.Pdu.VbList(1).Value.ToString)

                ' Uses the same eleven-field layout as the first attempt, so the line does not
                ' show which path produced it.
                _detailLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + fallbackTimestamp + ResourceStrings.GetString(82438990) + serialprinter + ResourceStrings.GetString(82438990) + CStr(idusuario) + ResourceStrings.GetString(82438990) + fallbackStatus + ResourceStrings.GetString(82438990) + fallbackDetail + ResourceStrings.GetString(82438990) + fallbackNote + ResourceStrings.GetString(82438990) + fallbackSupply + ResourceStrings.GetString(82438990) + CStr(fallbackLevel) + ResourceStrings.GetString(82438990) + fallbackColor)
                Me.SaveSupplyLevel(Me._deviceName, Me._deviceSerial, fallbackTimestamp, TCP, ResourceStrings.GetString(82390056), serialprinter, fallbackSupply, fallbackColor, fallbackStatus, idusuario, fallbackDetail, fallbackLevel)
            Catch fallbackEx As Exception

            End Try

            ' The first attempt's error is traced whether or not the fallback succeeded. A
            ' fallback failure is absorbed by the empty Catch above and writes nothing of its own.
            Me._logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82391003) & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Polls identity and page counters, then writes three report lines and records the black toner
    ''' and status. It then collects alerts and events.
    ''' </summary>
    Private Sub CollectDeviceStatus(ByVal ipaddress As String, ByVal community As String, ByVal version As String)

        Try
            Dim communityName As New OctetString(community)
            Dim agentParams As New AgentParameters(communityName)
            Dim reportKey As String = ResourceStrings.GetString(82443000)
            Dim reportGroup As String = ResourceStrings.GetString(82439333)
            ' Uses a different format resource from the counter methods, which take their own
            ' timestamps.
            Dim timestamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            ' Clearing first means _reportLines holds only this device's lines after a run, and
            ' stays empty if the Get or the parsing fails.
            Me._reportLines.Clear()

            Dim response As Object

            Select Case version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = _
                       SnmpVersion.Ver1
                    response = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = _
                     SnmpVersion.Ver3
                    response = New SnmpV3Packet
            End Select

            Dim agentAddress As New IpAddress(ipaddress)
            Dim target As New UdpTarget(agentAddress, 161, 2000, 1)
            Dim request As New Pdu(PduType.Get)
            ' Seven OIDs are read by index: 0 is the description and 1 the model, 2 is the total
            ' count, 3 and 4 are summed as prints, and 5 and 6 are summed as copies.
            request.VbList.Add(ResourceStrings.GetString(82386131))
            request.VbList.Add(ResourceStrings.GetString(82390088))
            request.VbList.Add(ResourceStrings.GetString(82390956))
            request.VbList.Add(ResourceStrings.GetString(82390916))
            request.VbList.Add(ResourceStrings.GetString(82390876))
            request.VbList.Add(ResourceStrings.GetString(82390836))
            request.VbList.Add(ResourceStrings.GetString(82390796))

            Try
                response = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try
            Dim description As String = response.Pdu.VbList(0).Value.ToString()
            Dim model As String = response.Pdu.VbList(1).Value.ToString()
            Dim totalCount As Integer = CInt(response.Pdu.VbList(2).Value.ToString())
            ' Example: replies of 1500, 900, 120, 400 and 80 for indexes 2 to 6 give a total of
            ' 1500, prints of 1020 and copies of 480. CInt throws on a non-numeric value or on a
            ' sum that exceeds Int32.
            Dim printCount As Integer = CInt(response.Pdu.VbList(3).Value.ToString()) + CInt(response.Pdu.VbList(4).Value.ToString())



            Dim copyCount As Integer = CInt(response.Pdu.VbList(5).Value.ToString()) + CInt(response.Pdu.VbList(6).Value.ToString())
            ' The same constant resource is passed as the status argument of SaveSupplyLevel in
            ' the counter methods.
            Dim statusCode As String = ResourceStrings.GetString(82390056)

            ' Each line is name, serial, timestamp, then model and count joined by a resource that
            ' differs on each of the three lines.
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82436922) + CStr(totalCount))

            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82443894) + CStr(printCount))

            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82443870) + CStr(copyCount))

            ' This call is outside the inner Try, but it traces its own failures, so status saving,
            ' alerts and events still run.
            Me.QueryPrinterCountersWithFallback(ipaddress, community, version, description, model, totalCount, copyCount)

            ' A failure here is logged, but alert and event collection still run. If WriteXMLData
            ' throws, SaveInventoryReport is skipped.
            Try
                Me.WriteXMLData(ipaddress, community, version, statusCode, description, model, timestamp)
                ' Receives the same timestamp as the report lines. The empty strings fill
                ' positions this call has no data for, and reportKey and reportGroup were read at
                ' the start.
                Me.SaveInventoryReport(Me._deviceName, Me._deviceSerial, timestamp, statusCode, description, model, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, ipaddress, String.Empty, reportKey, reportGroup)

            Catch xmlEx As Exception

                ' The entries are framed by the same separator resource at top and bottom, and
                ' GravaLogError is called only after all four are added.
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & xmlEx.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me.GravaLogError()

            End Try

            ' Reached only after the Get and the parsing succeed; both results replace whatever
            ' Alertas and Eventos held. Eventos also receives the model, identity and total count
            ' read above.
            Me.Alertas = Me.GetDeviceAlerts(ipaddress, community, version)
            Me.Eventos = Me._deviceEvents.GetDeviceAlerts(ipaddress, community, version, model, Me._deviceName, Me._deviceSerial, totalCount)

        Catch snmpEx As SnmpSharpNet.SnmpException
            Me._errorLog.Add(ResourceStrings.GetString(82438662))
            Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipaddress)
            Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            Me._errorLog.Add(ResourceStrings.GetString(82438662))
            Me.GravaLogError()

        End Try
    End Sub
End Class
