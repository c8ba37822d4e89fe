' Polls one networked device with a single SNMP Get request and turns the returned values into
' counter rows and supply-level rows. It then hands the collected fields to the XML and inventory
' writers before gathering alerts and events. PollDevice41 is part of the partial GetData class
' and works through shared fields: it reads _deviceName and _deviceSerial, clears and refills
' _reportLines, appends to _detailLines, and sets DeviceHomolog, Alertas and Eventos. Failures go
' to _errorLog, which is flushed with GravaLogError. Responses are read by position, so the order
' of the VbList.Add calls fixes which index holds which value.
Imports System.Management
Imports System.Text
Imports System.Timers
Imports System.Net.NetworkInformation
Imports SnmpSharpNet
Imports System.Net

Imports TorneRo.Resources.Library

Partial Public Class GetData

#Region "VARIAVEIS"

#End Region

#Region "TCPIP"

#End Region

#Region "SNMP"

    ''' <summary>
    ''' Sends one Get with seventeen OIDs and reads the answer by index. Supply parsing and report
    ''' writing each have their own Try, so a failure there is logged and the method moves on. The
    ''' outer handler catches only SnmpException, so a conversion or index error in the counter
    ''' reads reaches the caller.
    ''' </summary>
    Private Sub PollDevice41(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal flag As Boolean)

        Try

            ' Set before any network I/O, so DeviceHomolog keeps this value even when the poll
            ' later fails.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            Dim result As Object
            Dim requestPdu As Pdu
            Dim deviceModel, timestamp, suppliesHex As String
            Dim supplyName, supplyPart, supplySerial, supplyType As String
            Dim supplyLevel As Integer
            Dim supplyUnit As String
            Dim counter1 As Integer
            Dim statusText, statusCode As String
            Dim agentParams As AgentParameters
            Dim deviceInfo, versionText, deviceType As String

            Dim communityString As OctetString = New OctetString(community)
            agentParams = New AgentParameters(communityString)

            ' These two values are not read from the device; they pass unchanged as the last two
            ' arguments of SaveInventoryReport.
            Dim fixedValue1 As String = ResourceStrings.GetString(82439336)
            Dim fixedValue2 As String = ResourceStrings.GetString(82437233)

            ' Taken once, so every report row, detail row and XML record from this poll carries
            ' the same time. Error lines use a fresh DateTime.Now instead.
            timestamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            ' _reportLines holds only this poll's six counter rows. This method only appends to
            ' _detailLines and never clears it.
            _reportLines.Clear()

            ' ToUpper and Trim make the match against the three version strings ignore case and
            ' surrounding spaces. If none matches, agentParams keeps its default version and
            ' result stays Nothing until Request assigns it.
            versionText = version.ToUpper().Trim()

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

            ' Construct target
            Dim agentAddress As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(ip)
            ' In SnmpSharpNet the arguments are address, UDP port 161, a 2000 ms timeout and 1
            ' retry, so a silent agent costs roughly two timeouts before Request throws
            ' SnmpException.
            Dim target As UdpTarget = New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)

            ' Pdu class used for all requests
            requestPdu = New Pdu(PduType.Get)

            'INFORMAÇÕES TÉCNICAS
            requestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            ' The agent answers in request order, so these first three OIDs come back at indexes 0
            ' to 2.
            requestPdu.VbList.Add(ResourceStrings.GetString(82390088))
            requestPdu.VbList.Add(ResourceStrings.GetString(82392851))

            'IMPRESSORA
            requestPdu.VbList.Add(ResourceStrings.GetString(82439233))
            ' These two arrive at indexes 3 and 4.
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))

            'SCANNER
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187))
            ' These three arrive at indexes 5 to 7; index 7 is the one read as the status code
            ' below.
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))

            'INFORMACOES DE STATUS DA IMPRESSORA
            requestPdu.VbList.Add(ResourceStrings.GetString(82397423))
            ' These eight arrive at indexes 8 to 15. The code reads 8 to 11 and 15 as single
            ' counters and adds 12 to 14 together.
            requestPdu.VbList.Add(ResourceStrings.GetString(82397360))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397317))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397270))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397211))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397679))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397619))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397947))

            'INSUMOS DA IMPRESSORA
            requestPdu.VbList.Add(ResourceStrings.GetString(82397575))

            'Send request and wait for response
            Try
                ' result is declared As Object, so the Pdu and VbList accesses below are
                ' late-bound and are resolved at run time on whatever packet Request returns.
                result = target.Request(requestPdu, agentParams)
            Finally
                ' Closing in Finally releases the UDP socket even when Request throws, before the
                ' outer Catch runs.
                target.Close()
            End Try

            statusText = String.Empty
            ' Read before the other values because it picks statusText.
            statusCode = result.Pdu.VbList(7).Value.ToString

            ' Five known codes map to five texts. Any other code leaves statusText empty, and that
            ' empty text goes to SaveInventoryReport.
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

            deviceInfo = result.Pdu.VbList(0).Value.ToString
            deviceModel = result.Pdu.VbList(1).Value.ToString
            Dim value2 As String = result.Pdu.VbList(2).Value.ToString
            Dim value3 As String = result.Pdu.VbList(3).Value.ToString
            Dim value4 As String = result.Pdu.VbList(4).Value.ToString
            Dim value5 As String = result.Pdu.VbList(5).Value.ToString
            Dim value6 As String = result.Pdu.VbList(6).Value.ToString
            ' CInt on the text value throws InvalidCastException for a non-numeric answer, such as
            ' an error marker for an unsupported OID. The outer Catch does not handle that
            ' exception.
            counter1 = CInt(result.Pdu.VbList(8).Value.ToString)
            Dim counter2 As Integer = CInt(result.Pdu.VbList(9).Value.ToString)
            Dim counter3 As Integer = CInt(result.Pdu.VbList(10).Value.ToString)
            Dim counter4 As Integer = CInt(result.Pdu.VbList(11).Value.ToString)
            ' Three separate counters are reported as one total; for example 100, 20 and 3 give
            ' 123.
            Dim counterSum As Integer = CInt(result.Pdu.VbList(12).Value.ToString) + CInt(result.Pdu.VbList(13).Value.ToString) + CInt(result.Pdu.VbList(14).Value.ToString)
            Dim counter5 As Integer = CInt(result.Pdu.VbList(15).Value.ToString)
            ' Kept as raw text and searched later for one marker per supply.
            suppliesHex = result.Pdu.VbList(16).Value.ToString

            deviceType = ResourceStrings.GetString(82391832)

            ' Every counter row repeats device name, serial, timestamp and model, joined by the
            ' same separator string, followed by a row-specific label and the counter value.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82436922) & counter1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437538) & counter2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437526) & counter3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437499) & counter4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82397900) & counter5)
            ' The sixth row carries the sum of indexes 12 to 14 rather than a single counter.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437485) & counterSum)

            'INSUMOS

            Try

                'CILINDRO PRETO
                supplyName = ResourceStrings.GetString(82391830)
                supplyPart = String.Empty
                supplySerial = String.Empty
                supplyType = ResourceStrings.GetString(82397875)
                ' The text takes 20 characters from the marker and keeps characters 15 to 19. It
                ' removes one resource string, parses the rest as hexadecimal and divides by 100.
                ' For example, "01388" gives 5000, which becomes 50. "000FA" gives 250 and then
                ' 2.5, and CInt rounds half to even, which gives 2.
                supplyLevel = CInt(Convert.ToInt32(suppliesHex.Substring(suppliesHex.IndexOf(ResourceStrings.GetString(82392312)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                supplyUnit = ResourceStrings.GetString(82397871)
                ' Each supply row carries counter1, not a supply-specific counter. The fields are
                ' joined by the same separator as the report rows.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82438990) & counter1 & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyUnit)

                'CILINDRO CIANO
                supplyType = ResourceStrings.GetString(82397851)
                supplyName = ResourceStrings.GetString(82392307)
                supplyPart = String.Empty
                supplyUnit = ResourceStrings.GetString(82397871)
                supplySerial = String.Empty
                ' Same 20-character window and 5-character slice as the black row, found by a
                ' different marker. If the marker is missing, IndexOf returns -1 and Substring
                ' throws.
                supplyLevel = CInt(Convert.ToInt32(suppliesHex.Substring(suppliesHex.IndexOf(ResourceStrings.GetString(82392291)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82438990) & counter1 & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyUnit)

                'CILINDRO MAGENTA
                supplyType = ResourceStrings.GetString(82397829)
                supplyName = ResourceStrings.GetString(82392282)
                supplyPart = String.Empty
                ' The magenta, yellow, fuser and transfer rows leave supplyUnit empty, while the
                ' black and cyan rows use a unit string.
                supplyUnit = String.Empty
                supplySerial = String.Empty
                supplyLevel = CInt(Convert.ToInt32(suppliesHex.Substring(suppliesHex.IndexOf(ResourceStrings.GetString(82392269)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82438990) & counter1 & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyUnit)

                'CILINDRO AMARELO
                supplyType = ResourceStrings.GetString(82397809)
                supplyName = ResourceStrings.GetString(82397805)
                supplyPart = String.Empty
                supplyUnit = String.Empty
                supplySerial = String.Empty
                supplyLevel = CInt(Convert.ToInt32(suppliesHex.Substring(suppliesHex.IndexOf(ResourceStrings.GetString(82392247)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82438990) & counter1 & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyUnit)

                'FUSER KIT
                supplyType = ResourceStrings.GetString(82397788)
                ' The fuser row and the transfer row use the same supply-type string.
                supplyName = ResourceStrings.GetString(82397762)
                supplyPart = String.Empty
                supplyUnit = String.Empty
                supplySerial = String.Empty
                supplyLevel = CInt(Convert.ToInt32(suppliesHex.Substring(suppliesHex.IndexOf(ResourceStrings.GetString(82397743)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82438990) & counter1 & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyUnit)

                'TRANSFER KIT
                supplyType = ResourceStrings.GetString(82397788)
                ' The last supply, so a failure in any earlier supply skips this row.
                supplyName = ResourceStrings.GetString(82397734)
                supplyPart = String.Empty
                supplyUnit = String.Empty
                supplySerial = String.Empty
                supplyLevel = CInt(Convert.ToInt32(suppliesHex.Substring(suppliesHex.IndexOf(ResourceStrings.GetString(82397696)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82438990) & counter1 & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyUnit)

            Catch ex As Exception
                ' A parse failure for any supply lands here: rows already added stay in
                ' _detailLines, the remaining supplies are skipped, and execution continues to the
                ' report writers. The block is framed by the same line at start and end.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82398203))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceInfo)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Called after each error block, so every logged failure is written out before the
                ' method continues or returns.
                GravaLogError()
            End Try

            Try
                ' WriteXMLData runs first, so if it throws, SaveInventoryReport is skipped and
                ' only the error block below runs.
                WriteXMLData(ip, community, version, deviceType, deviceInfo, deviceModel, timestamp)
                ' The arguments are passed out of index order (value2, value4, statusText, value6,
                ' value5, ip, value3), so the meaning of each field depends on
                ' SaveInventoryReport's parameter order. Changing the OID order above shifts these
                ' values.
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, deviceType, deviceInfo, deviceModel, value2, value4, statusText, value6, value5, ip, value3, fixedValue1, fixedValue2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Runs after the writes even when supply parsing or writing failed. It is skipped only
            ' when an exception leaves the outer Try.
            Alertas = GetDeviceAlerts(ip, community, version)
            ' Receives the model and counter1 read above, along with the shared device name and
            ' serial.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, deviceModel, _deviceName, _deviceSerial, counter1)

        Catch ex As SnmpSharpNet.SnmpException
            ' Only SNMP failures, such as a Request timeout, reach here. By then DeviceHomolog is
            ' set and _reportLines has been cleared, but no rows from this poll have been added.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82398135))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

#End Region


End Class
