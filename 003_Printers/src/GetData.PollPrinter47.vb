' Polls one printer over SNMP with a single Get request and turns the answers into report lines, a
' supply-level record, alerts, XML output and an inventory record. PollPrinter47 builds the
' request, reads the response by position in its variable-binding list, and fills the shared
' _reportLines and _detailLines lists, which it clears first. Each later stage sits in its own
' Try, so a failure in the counters or supply stage is written to _errorLog and flushed through
' GravaLogError while the remaining stages still run. At the outer level only SnmpException is
' caught.
Imports TorneRo.Resources.Library
Imports SnmpSharpNet
Imports System.Management
Imports System.Text
Imports System.Net.Sockets
Imports System.Net.NetworkInformation
Imports System.Net.Mail

Partial Public Class GetData


    ''' <summary>
    ''' Every value below is read by its index in the response list, which follows the order of the
    ''' seventeen VbList.Add calls, so adding, removing or reordering one shifts all later reads.
    ''' errorState, totalCount, timeStamp and writeCommunity are reused by several later stages, so
    ''' the stages must keep their order.
    ''' </summary>
    Private Sub PollPrinter47(ByVal hostName As String, ByVal community As String, ByVal versionName As String, ByVal scan As Boolean)
        Try
            Dim response As Object
            Dim request As Pdu
            Dim errorState, timeStamp, statusText, printerStatus As String
            Dim parameters As AgentParameters
            Dim totalCount As Integer
            Dim sysDescription, writeCommunity, versionText, supplyLevel, extraInfo, tonerName As String
            Dim maxCapacity As Integer
            Dim colorName As String

            'Set up SNMP objects
            Dim communityString As OctetString = New OctetString(community)
            parameters = New AgentParameters(communityString)
            Dim upTimeOid As String = "1.3.6.1.2.1.1.3.0" 'sysUpTime.0
            ' upTimeOid and statusOid are not part of the request; they are only handed on to
            ' SaveInventoryReport.
            Dim statusOid As String = "1.3.6.1.4.1.1347.42.3.1.1.2.1.1.$"
            ' timeStamp uses a fixed format for report lines and XML, while requestTime uses the
            ' resource format and goes only to SaveSupplyLevel; each takes its own Date.Now.
            timeStamp = Format(Date.Now, "MM/dd/yyyy HH:mm:ss")
            Dim requestTime As String = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' Both lists are fields shared with the rest of the class, so they are emptied first
            ' and after this call hold only this host's lines.
            _reportLines.Clear()
            _detailLines.Clear()


            versionText = versionName.ToUpper.Trim
            ' Only the Version setting carries forward; the packet object created in each branch
            ' is replaced by the result of target.Request. A version text matching none of the
            ' three leaves the version as AgentParameters was constructed.
            Select Case versionText
                Case "V1"
                    parameters.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet
                Case "V2"
                    parameters.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet
                Case "V3"
                    parameters.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet

            End Select

            'Construct target
            Dim agentAddress As New IpAddress(hostName)
            ' Standard SNMP port 161, a 2000 ms timeout and one retry.
            Dim target As New UdpTarget(agentAddress, 161, 2000, 1)
            request = New Pdu(PduType.Get)
            request.VbList.Add("1.3.6.1.2.1.1.1.0") 'sysDescr.0
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.6.1.1") 'prtMarkerSuppliesDescription.1.1
            request.VbList.Add("1.3.6.1.4.1.1347.42.3.1.1.2.1.1.1")
            request.VbList.Add("1.3.6.1.2.1.25.3.5.1.1.1")
            request.VbList.Add("1.3.6.1.2.1.25.3.5.1.2.1")
            request.VbList.Add("1.3.6.1.2.1.43.5.1.1.17.1")
            request.VbList.Add("1.3.6.1.2.1.43.5.1.1.16.1")
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.6.1.3")
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.6.1.4")
            request.VbList.Add(ResourceStrings.GetString(82352558))
            request.VbList.Add(ResourceStrings.GetString(82353327))
            request.VbList.Add("1.3.6.1.2.1.17.1.1.0")
            request.VbList.Add("1.3.6.1.2.1.17.4.3.1.1.")
            request.VbList.Add("1.3.6.1.2.1.17.4.3.1.2.")
            request.VbList.Add("1.3.6.1.2.1.17.4.3.1.3.")
            request.VbList.Add("1.3.6.1.2.1.4.20.1.1.")
            request.VbList.Add("1.3.6.1.2.1.4.20.1.2.")


            'Make SNMP request
            Try
                ' Finally closes the UDP target whether the request succeeds or throws.
                response = target.Request(request, parameters)
            Finally
                target.Close()
            End Try


            ' The response is held as Object, so Pdu and VbList are resolved at run time.
            ' writeCommunity is a fixed literal that flows into SaveSupplyLevel, WriteXMLData and
            ' SaveInventoryReport.
            sysDescription = response.Pdu.VbList(0).Value.ToString
            writeCommunity = "[Write_community]"
            Dim supplyDescription As String = response.Pdu.VbList(1).Value.ToString
            Dim vendorStatus As String = response.Pdu.VbList(2).Value.ToString

            ' Reset first because a status value matching none of the five cases leaves statusText
            ' unchanged, so it stays empty.
            statusText = String.Empty
            printerStatus = response.Pdu.VbList(3).Value.ToString
            Select Case printerStatus
                Case Is = ResourceStrings.GetString(82437027)
                    statusText = ResourceStrings.GetString(82436987)
                Case Is = ResourceStrings.GetString(82437019)
                    statusText = ResourceStrings.GetString(82436983)
                Case Is = ResourceStrings.GetString(82437011)
                    statusText = ResourceStrings.GetString(82436965)
                Case Is = ResourceStrings.GetString(82437003)
                    statusText = ResourceStrings.GetString(82436958)
                Case Is = ResourceStrings.GetString(82436995)
                    statusText = ResourceStrings.GetString(82436943)
            End Select

            errorState = response.Pdu.VbList(4).Value.ToString
            Dim serialNumber As String = response.Pdu.VbList(5).Value.ToString
            ' Indexes 6 and 7 arrive as hex text; a resource-defined substring is stripped before
            ' HexToString turns them into readable text.
            Dim printerName As String = HexToString(response.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim supplyName As String = HexToString(response.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Parsed outside the inner Try blocks, so a non-numeric value throws
            ' InvalidCastException, which the outer SnmpException handler does not catch, and the
            ' poll ends here by propagating to the caller.
            totalCount = CInt(response.Pdu.VbList(8).Value.ToString)

            ' The total line comes first; every report line shares the name, serial, time stamp
            ' and error state prefix and differs only in the resource label before its count.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) _
                    & _deviceSerial & ResourceStrings.GetString(82438990) _
                    & timeStamp & ResourceStrings.GetString(82438990) _
                    & errorState & ResourceStrings.GetString(82436922) _
                    & totalCount)

            ' Indexes 9 to 14 share one Try: if one fails to parse, the lines already added stay
            ' in _reportLines and the remaining counters are skipped.
            Try
                Dim counter1 As Integer = CInt(response.Pdu.VbList(9).Value.ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) _
                       & _deviceSerial & ResourceStrings.GetString(82438990) _
                       & timeStamp & ResourceStrings.GetString(82438990) _
                       & errorState & ResourceStrings.GetString(82437526) _
                       & counter1)

                Dim counter2 As Integer = CInt(response.Pdu.VbList(10).Value.ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) _
                       & _deviceSerial & ResourceStrings.GetString(82438990) _
                       & timeStamp & ResourceStrings.GetString(82438990) _
                       & errorState & ResourceStrings.GetString(82437538) _
                       & counter2)

                Dim counter3 As Integer = CInt(response.Pdu.VbList(11).Value.ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) _
                       & _deviceSerial & ResourceStrings.GetString(82438990) _
                       & timeStamp & ResourceStrings.GetString(82438990) _
                       & errorState & ResourceStrings.GetString(82380239) _
                       & counter3)

                Dim counter4 As Integer = CInt(response.Pdu.VbList(12).Value.ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) _
                       & _deviceSerial & ResourceStrings.GetString(82438990) _
                       & timeStamp & ResourceStrings.GetString(82438990) _
                       & errorState & ResourceStrings.GetString(82390642) _
                       & counter4)

                ' Two values feed one line; for example 120 at index 13 and 30 at index 14 give
                ' 150. A sum beyond Integer range throws OverflowException, which lands in the
                ' Catch below.
                Dim counterSum As Integer = CInt(response.Pdu.VbList(13).Value.ToString) + CInt(response.Pdu.VbList(14).Value.ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) _
                       & _deviceSerial & ResourceStrings.GetString(82438990) _
                       & timeStamp & ResourceStrings.GetString(82438990) _
                       & errorState & ResourceStrings.GetString(82437485) _
                       & counterSum)

            Catch ex As Exception
                ' Each failure is framed by star lines, every line stamped with its own Date.Now,
                ' and the log is flushed at once through GravaLogError.
                _errorLog.Add("******************************")
                _errorLog.Add(Format(Date.Now, "MM/dd/yyyy HH:mm:ss") & ResourceStrings.GetString(82354151))
                _errorLog.Add(Format(Date.Now, "MM/dd/yyyy HH:mm:ss") & ResourceStrings.GetString(82413964) & hostName)
                _errorLog.Add(Format(Date.Now, "MM/dd/yyyy HH:mm:ss") & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add("******************************")
                Me.GravaLogError()
            End Try

            Try
                ' Supply level is kept as raw text; the two extra fields stay empty but still
                ' occupy their positions in the detail line.
                supplyLevel = response.Pdu.VbList(15).Value.ToString
                extraInfo = String.Empty
                Dim extraInfo2 As String = String.Empty
                tonerName = _dh.Toner
                ' A non-numeric capacity throws here, before the detail line is added and before
                ' SaveSupplyLevel, while supplyLevel is kept as raw text.
                maxCapacity = CInt(response.Pdu.VbList(16).Value.ToString)
                colorName = _dh.Color_Black

                ' Field order is name, serial, time stamp, error state, total, level, two empty
                ' fields, toner, capacity and color, all joined by the same resource separator.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) _
                        & _deviceSerial & ResourceStrings.GetString(82438990) _
                        & timeStamp & ResourceStrings.GetString(82438990) _
                        & errorState & ResourceStrings.GetString(82438990) _
                        & totalCount & ResourceStrings.GetString(82438990) _
                        & supplyLevel & ResourceStrings.GetString(82438990) _
                        & extraInfo & ResourceStrings.GetString(82438990) _
                        & extraInfo2 & ResourceStrings.GetString(82438990) _
                        & tonerName & ResourceStrings.GetString(82438990) _
                        & maxCapacity & ResourceStrings.GetString(82438990) _
                        & colorName)

                ' Receives requestTime rather than timeStamp and only the first of the two empty
                ' extra fields.
                SaveSupplyLevel(_deviceName, _
                    _deviceSerial, _
                    requestTime, _
                    sysDescription, _
                    writeCommunity, _
                    errorState, _
                    tonerName, _
                    colorName, _
                    supplyLevel, _
                    totalCount, _
                    extraInfo, _
                    maxCapacity)

            Catch ex As Exception
                _errorLog.Add("******************************")
                _errorLog.Add(Format(Date.Now, "MM/dd/yyyy HH:mm:ss") & ResourceStrings.GetString(82354061))
                _errorLog.Add(Format(Date.Now, "MM/dd/yyyy HH:mm:ss") & ResourceStrings.GetString(82413964) & hostName)
                _errorLog.Add(Format(Date.Now, "MM/dd/yyyy HH:mm:ss") & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add("******************************")
                Me.GravaLogError()
            End Try

            ' Runs whether or not the counter and supply blocks failed, since those catch their
            ' own errors; Eventos is built from this poll's error state and total count.
            Alertas = Me.GetDeviceAlerts(hostName, community, versionName)
            Eventos = _deviceEvents.GetDeviceAlerts(hostName, community, versionName, errorState, _deviceName, _deviceSerial, totalCount)

            ' XML output and device details share one Try, so if WriteXMLData throws,
            ' SaveInventoryReport does not run.
            Try
                Me.WriteXMLData(hostName, _
                                community, _
                                versionName, _
                                writeCommunity, _
                                sysDescription, _
                                errorState, _
                                timeStamp)

                ' Passes both the stored _deviceSerial and the serialNumber read from index 5,
                ' along with the two OID strings that were never requested.
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, writeCommunity, sysDescription, errorState, serialNumber, vendorStatus, statusText, printerName, supplyName, hostName, supplyDescription, upTimeOid, statusOid)
            Catch ex As Exception
                _errorLog.Add("******************************")
                _errorLog.Add(Format(Date.Now, "MM/dd/yyyy HH:mm:ss") & " - ERROR Gravação XML DevicesPR")
                _errorLog.Add(Format(Date.Now, "MM/dd/yyyy HH:mm:ss") & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add("******************************")
                Me.GravaLogError()
            End Try

        Catch ex As SnmpException
            ' Logs in the same framed form with the host name and message; exceptions of other
            ' types raised outside the inner Try blocks are not caught here and reach the caller.
            _errorLog.Add("******************************")
            _errorLog.Add(Format(Date.Now, "MM/dd/yyyy HH:mm:ss") & " - ERROR Sondagem SNMP")
            _errorLog.Add(Format(Date.Now, "MM/dd/yyyy HH:mm:ss") & ResourceStrings.GetString(82413964) & hostName)
            _errorLog.Add(Format(Date.Now, "MM/dd/yyyy HH:mm:ss") & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add("******************************")
            Me.GravaLogError()
        End Try


    End Sub

End Class
