' Four collection routines of the partial GetData class each read one kind of network printer over
' SNMP, turn the readings into report lines and pass them to the storage and alert helpers. Each
' one clears the shared _reportLines list, reads values through QueryValueText and QueryValueInt
' (one routine also sends its own Get request), and adds one line per counter. It then calls
' WriteXMLData and SaveInventoryReport, and finally fills Alertas from GetDeviceAlerts and Eventos
' from _deviceEvents. An SnmpException ends the routine and is written to _errorLog before
' GravaLogError is called. A failure while saving is logged separately, so the alert and event
' calls still run.
Imports TorneRo.Resources.Library
Imports System.Net
Imports SnmpSharpNet
Imports System.Data.SqlClient

Partial Public Class GetData


    ''' <summary>
    ''' Reads the identity, location and total page counter of one device and writes four report
    ''' lines. Only the first line carries a counter read from the device; the other three carry a
    ''' literal 0. The values are then passed on to the XML writer, the inventory report, and the
    ''' alert and event collectors.
    ''' </summary>
    Private Sub CollectPageCounters(ByVal hostAddress As String, community As String, ByVal versionText As String)
        Try
            Dim deviceId As String
            Dim readTime As String
            Dim statusText As String
            Dim statusCode As String
            Dim deviceType As String
            Dim totalPages As Integer
            Dim sourceName As String
            Dim communityString As New OctetString(community)
            Dim agentParams As New AgentParameters(communityString)
            ' vendorName and vendorFamily are only used as the last two arguments of
            ' SaveInventoryReport.
            Dim vendorName As String = ResourceStrings.GetString(82439336)
            Dim vendorFamily As String = ResourceStrings.GetString(82437233)
            Dim readDate As String

            ' The time is formatted once, so every report line, the XML write and the inventory
            ' report share the same readTime, even if the SNMP reads take several seconds.
            readTime = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            readDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' _reportLines is shared state of the class. Clearing it first means only this
            ' device's lines are present when WriteXMLData and SaveInventoryReport run later in
            ' the method.
            _reportLines.Clear()

            deviceType = ResourceStrings.GetString(82383809)
            ' deviceId and serialText (below) are queried with the same resource key, so both hold
            ' the value read for that key. deviceId goes into every report line and into the alert
            ' calls, while serialText goes only to SaveInventoryReport.
            deviceId = QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82439233))
            Dim modelText As String = QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82390491))
            Dim serialText As String = QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82439233))
            Dim locationText As String = QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82442456))
            ' statusCode is not read from the device here, unlike in CollectTonerSupplies. The
            ' Select below therefore compares only this fixed value against the five status keys,
            ' and statusText stays empty unless one of them matches it.
            statusCode = String.Empty
            statusText = String.Empty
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

            ' The total counter is read with the same key that CollectInkSupplies uses.
            ' CollectTonerSupplies and CollectVersionedCounters use a different key for their
            ' totals.
            totalPages = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82439498))
            sourceName = ResourceStrings.GetString(82390056)

            ' Every report line has the same shape: device name, device serial, read time and
            ' deviceId joined by one separator string, followed by a label string and the value.
            ' For example, a total of 12345 gives the four shared fields, the label and then the
            ' text 12345.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & totalPages)
            ' This line and the next two reuse labels that CollectVersionedCounters fills with
            ' real counts, but here the value is the constant 0. The lines are present and zero
            ' rather than missing.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443894) & 0)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443870) & 0)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & 0)

            ' The save steps have their own catch for any exception, so a storage failure is
            ' logged and the alert and event collection below still runs. If WriteXMLData throws,
            ' SaveInventoryReport is skipped.
            Try
                WriteXMLData(hostAddress, community, versionText, sourceName, deviceType, deviceId, readTime)
                SaveInventoryReport(_deviceName, _deviceSerial, readTime, sourceName, deviceType, deviceId, modelText, locationText, statusText, String.Empty, String.Empty, hostAddress, serialText, vendorName, vendorFamily)
            Catch ex As Exception
                ' Error entries are written as a block: a separator line, a timestamped heading, a
                ' timestamped detail with the exception message, and a closing separator.
                ' GravaLogError is then called once the block is complete.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alertas and Eventos are assigned on every path that reaches this point. Eventos also
            ' receives deviceId, the device name and serial, and totalPages.
            Alertas = GetDeviceAlerts(hostAddress, community, versionText)
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, versionText, deviceId, _deviceName, _deviceSerial, totalPages)

        Catch Snmp As SnmpException
            ' Only SnmpException is caught here. Any other exception from the queries or from
            ' building the lines propagates to the caller, and in that case no alerts or events
            ' are assigned.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Snmp.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Collects the full counter set, choosing the SNMP version and packet type from versionText.
    ''' The three device names tested below get a shorter line set and a different value passed to
    ''' QueryPrinterCountersWithFallback.
    ''' </summary>
    Private Sub CollectVersionedCounters(ByVal hostAddress As String, community As String, ByVal versionText As String)
        ' The whole body sits inside one Try, so an SnmpException from the direct Get request or
        ' from any QueryValueInt call stops collection for this device.
        Try
            Dim deviceId As String
            Dim readTime As String
            Dim agentParams As AgentParameters
            Dim response As Object
            Dim largeCount1, smallCount1, largeCount2, smallCount2 As Integer
            Dim request As Pdu
            Dim deviceType As String
            Dim totalPages, firstCount2, secondCount2, meterCount, weightedCount2 As Integer
            Dim sourceName As String
            Dim firstCount1, secondCount1, combinedCount As Integer
            Dim weightedCount1 As Integer
            Dim communityString As OctetString

            ' agentParams is built from the community string here and receives its SNMP version
            ' from the Select below before the direct request uses it.
            communityString = New OctetString(community)
            agentParams = New AgentParameters(communityString)
            Dim vendorName As String = ResourceStrings.GetString(82443000)
            Dim vendorFamily As String = ResourceStrings.GetString(82439333)
            readTime = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            _reportLines.Clear()

            ' Uppercasing and trimming lets the version text match the three keys regardless of
            ' case or surrounding spaces. If none matches, agentParams keeps the version it was
            ' constructed with and response stays Nothing until Request assigns it.
            Dim versionKey As String = versionText.ToUpper().Trim()
            Select Case versionKey
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet()
            End Select
            ' The request goes to UDP port 161 with a 2000 ms timeout and 1 retry.
            Dim targetAddress As New SnmpSharpNet.IpAddress(hostAddress)
            Dim target As New UdpTarget(targetAddress, 161, 2000, 1)
            ' A single Get PDU carries two object identifiers from resource strings. Only the
            ' second one is read from the reply.
            request = New Pdu(PduType.Get)
            request.VbList.Add(ResourceStrings.GetString(82386066))
            request.VbList.Add(ResourceStrings.GetString(82390088))
            ' The Finally closes the UDP target even when Request throws, so its socket is
            ' released before the SnmpException reaches the outer catch.
            Try
                response = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try
            deviceType = ResourceStrings.GetString(82383794)
            ' VbList is zero-based, so index 1 is the value of the second identifier added to the
            ' PDU. response is declared as Object, so .Pdu is resolved late, at run time.
            deviceId = response.Pdu.VbList(1).Value.ToString
            ' From here on, values come from QueryValueInt, which makes its own request per key
            ' instead of reusing the target above.
            totalPages = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82387072))
            QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82390916))
            firstCount1 = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82388650))
            firstCount2 = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82388610))
            ' For example, firstCount1 = 1000 and firstCount2 = 300 give firstSum = 1300. The sum
            ' and both parts appear as separate lines in the default branch.
            Dim firstSum As Integer = firstCount1 + firstCount2
            secondCount1 = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82388570))
            secondCount2 = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82388530))
            Dim secondSum As Integer = secondCount1 + secondCount2
            ' Default value for QueryPrinterCountersWithFallback: the second count of each pair, for
            ' example 300 + 200 = 500. It is replaced for the three named devices below.
            combinedCount = firstCount2 + secondCount2
            sourceName = ResourceStrings.GetString(82390056)
            ' extraCount is reported only in the default branch, under the same label key that the
            ' other routines use for their fourth line.
            Dim extraCount As Integer = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82387216))
            ' pageTotal is read with the same key as totalPages above, so it is a second reading
            ' of that counter. It is reported under its own label, and only in the default branch.
            Dim pageTotal As Integer = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82387072))
            ' meterCount is reported in both branches. For the three named devices it also
            ' replaces totalPages as the value of the total label.
            meterCount = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82390956))
            largeCount1 = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82390876))
            smallCount1 = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82386978))
            largeCount2 = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82387450))
            smallCount2 = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82387410))

            ' Plain sums of each large/small pair. For example, largeCount1 = 150 and smallCount1
            ' = 400 give pageSum1 = 550.
            Dim pageSum1 As Integer = largeCount1 + smallCount1
            Dim pageSum2 As Integer = largeCount2 + smallCount2

            ' In the weighted counts each large page counts double: 150 * 2 + 400 = 700. With
            ' Visual Basic's default overflow checking, a result beyond the Integer range raises
            ' OverflowException, which is not caught by this method.
            weightedCount1 = largeCount1 * 2 + smallCount1
            weightedCount2 = largeCount2 * 2 + smallCount2

            ' String.Equals compares ordinally and is case-sensitive, so the device name must
            ' match one of the three resource strings exactly. These devices get 8 report lines;
            ' the default branch writes 18.
            If (((_deviceName.Equals(ResourceStrings.GetString(82444050)) OrElse _deviceName.Equals(ResourceStrings.GetString(82444046)) OrElse _deviceName.Equals(ResourceStrings.GetString(82444069))))) Then
                ' For these devices the total label carries meterCount, and the same value appears
                ' again under the meter label on the next line.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & meterCount)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388490) & meterCount)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388842) & weightedCount1)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388822) & weightedCount2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388976) & largeCount1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388944) & smallCount1)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388912) & largeCount2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388887) & smallCount2)
                ' For these devices QueryPrinterCountersWithFallback receives the weighted second count
                ' instead of firstCount2 + secondCount2.
                combinedCount = weightedCount2
            Else

                ' The default branch writes lines in this order: total, the two pair sums, the
                ' second total reading, meter, the four raw large/small counts, the two weighted
                ' counts, extraCount, and then each first/second sum followed by its two parts.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & totalPages)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443894) & pageSum1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443870) & pageSum2)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388777) & pageTotal)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388490) & meterCount)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388976) & largeCount1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388944) & smallCount1)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388912) & largeCount2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388887) & smallCount2)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388842) & weightedCount1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388822) & weightedCount2)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & extraCount)
                ' firstSum is written before firstCount1 and firstCount2, and secondSum before its
                ' parts. A reader of the lines can check each sum against its two parts, for
                ' example 1300 = 1000 + 300.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380239) & firstSum)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380222) & firstCount1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380196) & firstCount2)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82379870) & secondSum)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380173) & secondCount1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380147) & secondCount2)
            End If

            ' Runs before the save block. It traces its own failures, so saving, alerts and events
            ' still run.
            QueryPrinterCountersWithFallback(hostAddress, community, versionText, deviceType, deviceId, totalPages, combinedCount)

            ' Same save and logging pattern as the other routines.
            Try
                WriteXMLData(hostAddress, community, versionText, sourceName, deviceType, deviceId, readTime)
                ' This routine does not read model, location, status or a separate serial, so it
                ' passes empty strings in those positions of SaveInventoryReport.
                SaveInventoryReport(_deviceName, _deviceSerial, readTime, sourceName, deviceType, deviceId, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, hostAddress, String.Empty, vendorName, vendorFamily)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try


            ' Both alert calls receive totalPages, not meterCount, even for the three named
            ' devices.
            Alertas = GetDeviceAlerts(hostAddress, community, versionText)
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, versionText, deviceId, _deviceName, _deviceSerial, totalPages)

        Catch Snmp As SnmpException
            ' Same SNMP error block as the other routines; the host address is logged on its own
            ' line before the exception message.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Snmp.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Reads identity, operational status and four page counters of one device, then samples five
    ''' consumables through ReadSnmpSample before saving and collecting alerts. Status is the only
    ''' value in this file that goes through the code-to-text mapping after actually being read from
    ''' the device.
    ''' </summary>
    Private Sub CollectTonerSupplies(ByVal hostAddress As String, community As String, ByVal versionText As String)
        Try
            Dim deviceId As String
            Dim totalPages As Integer
            Dim deviceType As String
            Dim readTime As String
            Dim statusText As String
            Dim readDate As String
            Dim statusCode As String
            Dim sourceName As String
            Dim communityString As OctetString
            communityString = New OctetString(community)
            Dim agentParams As New AgentParameters(communityString)
            Dim vendorName As String = ResourceStrings.GetString(82439336)
            Dim vendorFamily As String = ResourceStrings.GetString(82437233)
            readTime = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            readDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()

            deviceType = ResourceStrings.GetString(82383769)
            ' deviceId is queried with a key that differs from the serial key used on the next
            ' lines, so here the identifier and serialText can differ.
            deviceId = QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82387172))
            Dim modelText As String = QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82390491))
            Dim serialText As String = QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82439233))
            Dim locationText As String = QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82442456))
            ' The status code is read as text, and the Select below turns it into statusText. A
            ' code outside the five keys leaves statusText empty, and that empty value is still
            ' passed to SaveInventoryReport.
            statusCode = QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82442432))
            statusText = String.Empty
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
            ' totalPages uses the same key as CollectVersionedCounters. pageCountC uses the key
            ' that routine reads into extraCount, and it is reported under the same label.
            totalPages = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82387072))
            Dim pageCountA As Integer = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82393105))
            Dim pageCountB As Integer = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82393577))
            Dim pageCountC As Integer = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82387216))

            sourceName = ResourceStrings.GetString(82390056)

            ' Four lines in the common format: the total followed by the three extra counters.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & totalPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437526) & pageCountA)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437538) & pageCountB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & pageCountC)

            ' Each ReadSnmpSample call handles one consumable. It receives a triple of resource
            ' keys, a supply type and colour from _dh, and the device identity. totalPages is
            ' passed in two argument positions. The five calls run in sequence, and an
            ' SnmpException from any of them skips the rest, the saving and the alert calls.
            ReadSnmpSample(hostAddress, community, versionText, readDate, totalPages, totalPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(hostAddress, community, versionText, readDate, totalPages, totalPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Fuser, _dh.Color_Na, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(hostAddress, community, versionText, readDate, totalPages, totalPages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Transfer_Roller, _dh.Color_Na, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(hostAddress, community, versionText, readDate, totalPages, totalPages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.ADF_Maintenance_Kit, _dh.Color_Na, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(hostAddress, community, versionText, readDate, totalPages, totalPages, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Tray_1_PaperFeeding_Roller_Unit, _dh.Color_Na, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)

            ' Same save pattern: a failure here is logged, and the method continues to the alert
            ' calls.
            Try
                WriteXMLData(hostAddress, community, versionText, sourceName, deviceType, deviceId, readTime)
                SaveInventoryReport(_deviceName, _deviceSerial, readTime, sourceName, deviceType, deviceId, modelText, locationText, statusText, String.Empty, String.Empty, hostAddress, serialText, vendorName, vendorFamily)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alertas and Eventos are only assigned when every query and sample above succeeded.
            Alertas = GetDeviceAlerts(hostAddress, community, versionText)
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, versionText, deviceId, _deviceName, _deviceSerial, totalPages)

        Catch Snmp As SnmpException
            ' Any exception other than SnmpException, including one raised inside ReadSnmpSample,
            ' is not handled here and propagates to the caller.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Snmp.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Reads identity and the total counter of one device, writes three report lines, and then
    ''' samples five coloured cartridges and one waste unit through ReadSnmpSample. The save, alert
    ''' and error handling are the same as in the other routines.
    ''' </summary>
    Private Sub CollectInkSupplies(ByVal hostAddress As String, community As String, ByVal versionText As String)
        Try
            Dim totalPages As Integer
            Dim deviceId, deviceType, readDate, statusText, readTime As String
            Dim statusCode, sourceName As String
            Dim communityString As OctetString
            communityString = New OctetString(community)
            Dim agentParams As New AgentParameters(communityString)
            Dim vendorName As String = ResourceStrings.GetString(82443000)
            ' vendorFamily uses a key not used by the other routines, while vendorName matches
            ' CollectVersionedCounters.
            Dim vendorFamily As String = ResourceStrings.GetString(82393357)
            readTime = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            readDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()

            deviceType = ResourceStrings.GetString(82383746)
            ' deviceId is read with its own key. serialText below uses the serial key shared with
            ' the other routines.
            deviceId = QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82387537))
            Dim modelText As String = QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82390491))
            Dim serialText As String = QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82439233))
            Dim locationText As String = QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82442456))
            ' As in CollectPageCounters, statusCode is fixed rather than queried, so statusText
            ' depends only on whether one of the five keys matches that fixed value.
            statusCode = String.Empty
            statusText = String.Empty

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
            ' The total is read with the same key as in CollectPageCounters.
            totalPages = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82439498))
            sourceName = ResourceStrings.GetString(82390056)

            ' Only three lines are written: the total and two lines with a literal 0. Unlike
            ' CollectPageCounters, there is no fourth zero line.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & totalPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443894) & 0)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443870) & 0)

            ' The first five key triples are the same ones CollectTonerSupplies uses, here paired
            ' with Ink_Cartridge and five different colour values. The sixth call adds the
            ' waste-ink unit with its own triple. The calls run in order, and a failure stops the
            ' remaining samples.
            ReadSnmpSample(hostAddress, community, versionText, readDate, totalPages, totalPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Ink_Cartridge, _dh.Color_Black_MB1, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(hostAddress, community, versionText, readDate, totalPages, totalPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Ink_Cartridge, _dh.Color_Black, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(hostAddress, community, versionText, readDate, totalPages, totalPages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Ink_Cartridge, _dh.Color_Yellow, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(hostAddress, community, versionText, readDate, totalPages, totalPages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Ink_Cartridge, _dh.Color_Magenta, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(hostAddress, community, versionText, readDate, totalPages, totalPages, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Ink_Cartridge, _dh.Color_Cyan, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(hostAddress, community, versionText, readDate, totalPages, totalPages, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Waste_Ink, _dh.Color_Na, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)

            ' The inventory report receives the model, location and serial read above, together
            ' with the statusText mapped from the fixed status code.
            Try
                WriteXMLData(hostAddress, community, versionText, sourceName, deviceType, deviceId, readTime)
                SaveInventoryReport(_deviceName, _deviceSerial, readTime, sourceName, deviceType, deviceId, modelText, locationText, statusText, String.Empty, String.Empty, hostAddress, serialText, vendorName, vendorFamily)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Runs only if no SnmpException occurred. A failure in the save block does not prevent
            ' it.
            Alertas = GetDeviceAlerts(hostAddress, community, versionText)
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, versionText, deviceId, _deviceName, _deviceSerial, totalPages)

        Catch Snmp As SnmpException
            ' Same logging block as the other routines: separator, timestamped heading, host
            ' address, exception message and separator, followed by GravaLogError.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Snmp.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub


End Class
