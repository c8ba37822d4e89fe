' Polls one printer over SNMP and turns its answers into report lines, supply detail, alerts and
' saved records. QueryDevice2 sends a single GET for fifteen objects, reads the replies by
' position, then makes twelve further QueryValueInt calls for counters. The shared _reportLines
' and _detailLines lists are cleared on entry and refilled, and _deviceName and _deviceSerial must
' already be set because every line starts with them. The supply step and the save step each have
' their own handler, so a failure in either is written to _errorLog and followed by GravaLogError
' while the rest of the poll still runs.
Imports TorneRo.Resources.Library.DataFiles.Alerts
Imports TorneRo.Resources.Library.DataFiles.General
Imports TorneRo.Resources.Library.DataFiles.Registry
Imports SnmpSharpNet
Imports System.Net
Imports System.Text

Partial Public Class GetData

#Region "Declarations"

#End Region


    ''' <summary>
    ''' snmpVersion is upper-cased and trimmed before matching, so letter case and surrounding
    ''' spaces do not matter. Only SnmpException is caught at this level; any other failure outside
    ''' the two inner handlers, such as a non-numeric counter reply, propagates to the caller.
    ''' </summary>
    Private Sub QueryDevice2(host As String, community As String, snmpVersion As String, flag As Boolean)
        Try
            Dim printerState As String
            Dim result As Object
            Dim timestamp, stateText As String
            'Get SNMP data from device
            Dim communityString As New OctetString(community)
            'Define SNMP parameters
            Dim param As New AgentParameters(communityString)
            ' These two resource strings are only handed through to SaveInventoryReport at the
            ' end.
            Dim fixedValue1 As String = ResourceStrings.GetString(82439336)
            Dim fixedValue2 As String = ResourceStrings.GetString(82437233)
            ' timestamp and dateStamp format the same moment with two different patterns;
            ' timestamp goes into the report and detail lines and the XML and inventory saves,
            ' while dateStamp goes only into SaveSupplyLevel.
            timestamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim dateStamp As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Clearing here means the lists hold only this device's lines after the call, so a
            ' caller must read them before the next poll.
            _reportLines.Clear()
            _detailLines.Clear()
            Dim version = snmpVersion.ToUpper.Trim
            ' Only param.Version shapes the request; the packet stored in result here is replaced
            ' by the reply from target.Request.
            Select Case version
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver1
                    result = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver2
                    result = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver3
                    result = New SnmpV3Packet
            End Select
            'UDP Protocol
            Dim ip As New SnmpSharpNet.IpAddress(host)
            ' Uses the standard SNMP agent port 161, a 2000 ms timeout and one retry, so an
            ' unreachable host fails after the timeout and the retry with an SnmpException.
            Dim target As New UdpTarget(ip, 161, 2000, 1)
            ' All fifteen objects go into one GET and the reply is read by position, so the order
            ' of these Add calls fixes which index holds which value below; inserting or
            ' reordering one shifts every later index.
            Dim request As New Pdu(PduType.Get)
            request.VbList.Add(ResourceStrings.GetString(82412720))
            request.VbList.Add(ResourceStrings.GetString(82326636))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82392063))
            request.VbList.Add(ResourceStrings.GetString(82329601))
            request.VbList.Add(ResourceStrings.GetString(82397990))
            request.VbList.Add(ResourceStrings.GetString(82439233))
            request.VbList.Add(ResourceStrings.GetString(82327039))
            request.VbList.Add(ResourceStrings.GetString(82326999))
            request.VbList.Add(ResourceStrings.GetString(82326957))
            request.VbList.Add(ResourceStrings.GetString(82326915))
            request.VbList.Add(ResourceStrings.GetString(82439468))
            request.VbList.Add(ResourceStrings.GetString(82439425))
            request.VbList.Add(ResourceStrings.GetString(82439906))
            ' Closing in Finally releases the UDP socket even when the request throws.
            Try
                result = target.Request(request, param)
            Finally
                target.Close()
            End Try
            ' result is declared as Object, so .Pdu is late-bound and resolved at run time against
            ' whichever packet type the request returned.
            Dim description As String = result.Pdu.VbList(0).Value.ToString
            Dim notes As String = ResourceStrings.GetString(82326873)
            Dim statusValue As String = result.Pdu.VbList(1).Value.ToString
            Dim alertValue As String = result.Pdu.VbList(2).Value.ToString
            stateText = String.Empty
            Dim stateCode As String = result.Pdu.VbList(3).Value.ToString
            ' A stateCode that matches none of the five resource values leaves stateText empty,
            ' and that empty text is what SaveInventoryReport receives.
            Select Case stateCode
                Case ResourceStrings.GetString(82437027)
                    stateText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    stateText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    stateText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    stateText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    stateText = ResourceStrings.GetString(82436943)
            End Select
            printerState = result.Pdu.VbList(4).Value.ToString
            Dim deviceType As String = result.Pdu.VbList(5).Value.ToString
            Dim location, details As String
            ' Every occurrence of one resource string is removed before HexToString converts the
            ' remaining text; location and details get the same treatment.
            location = HexToString(result.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            details = HexToString(result.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Assigning the reply string to an Integer relies on implicit conversion; a reply that
            ' is not a whole number throws here, outside the inner handlers, and leaves the
            ' method.
            Dim readings As Integer = result.Pdu.VbList(8).Value.ToString
            Dim scans As Integer = result.Pdu.VbList(9).Value.ToString
            Dim colorPrints As Integer = result.Pdu.VbList(10).Value.ToString
            Dim colorDuplex As Integer = result.Pdu.VbList(11).Value.ToString
            ' Each report line is device name, serial, timestamp and state joined by one separator
            ' string, followed by a per-counter label and the count; four lines come from the GET
            ' reply here and twelve from QueryValueInt below, sixteen in all.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + printerState + ResourceStrings.GetString(82436922) & readings)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + printerState + ResourceStrings.GetString(82437538) & scans)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + printerState + ResourceStrings.GetString(82437526) & colorPrints)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + printerState + ResourceStrings.GetString(82437485) & colorDuplex)
            ' Each counter gets its own QueryValueInt call with the same host, community and
            ' version instead of joining the GET above.
            Dim counter1 As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82332384))
            Dim counter2 As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82332620))
            Dim counter3 As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82332660))
            Dim counter4 As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82332580))
            Dim counter5 As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82332540))
            Dim counter6 As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82332500))
            Dim counter7 As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82332460))
            Dim counter8 As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82332420))
            Dim counter9 As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82332892))
            Dim counter10 As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82332852))
            Dim counter11 As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82332815))
            Dim counter12 As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82332774))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + printerState + ResourceStrings.GetString(82380239) & counter1)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + printerState + ResourceStrings.GetString(82349351) & counter2)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + printerState + ResourceStrings.GetString(82379870) & counter3)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + printerState + ResourceStrings.GetString(82395569) & counter4)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + printerState + ResourceStrings.GetString(82392937) & counter5)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + printerState + ResourceStrings.GetString(82332721) & counter6)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + printerState + ResourceStrings.GetString(82317326) & counter7)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + printerState + ResourceStrings.GetString(82395528) & counter8)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + printerState + ResourceStrings.GetString(82377512) & counter9)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + printerState + ResourceStrings.GetString(82323044) & counter10)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + printerState + ResourceStrings.GetString(82330087) & counter11)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + printerState + ResourceStrings.GetString(82330058) & counter12)
            ' This block is isolated so that a missing or bad supply reading is logged without
            ' stopping the alert lookups and saves that follow.
            Try
                Dim supplyValue As String = result.Pdu.VbList(12).Value.ToString
                Dim supplyModel As String = String.Empty
                Dim supplyCode As String = String.Empty
                ' Supply type and color are fixed to _dh.Toner and _dh.Color_Black, while model
                ' and code stay empty.
                Dim supplyType As String = _dh.Toner
                Dim supplyLevel As Integer = result.Pdu.VbList(14).Value.ToString
                Dim supplyCapacity As Integer = result.Pdu.VbList(13).Value.ToString
                ' The percentage is level (index 14) over capacity (index 13) times 100, rounded
                ' by CInt. Level 30 with capacity 120 gives 0.25 * 100 = 25. Level 1 with capacity
                ' 8 gives 12.5, which CInt rounds half-to-even to 12. A zero capacity gives an
                ' infinite or NaN quotient that CInt rejects, so control jumps to the handler.
                Dim supplyPercent As Integer = CInt((CInt(result.Pdu.VbList(14).Value.ToString) / CInt(result.Pdu.VbList(13).Value.ToString)) * 100)
                Dim supplyColor As String = _dh.Color_Black
                ' The detail line repeats the report prefix, then adds readings, supply value,
                ' model, code, type, percent and color, all separated by the same string.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timestamp + ResourceStrings.GetString(82438990) + printerState + ResourceStrings.GetString(82438990) & readings & ResourceStrings.GetString(82438990) + supplyValue + ResourceStrings.GetString(82438990) + supplyModel + ResourceStrings.GetString(82438990) + supplyCode + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) & supplyPercent & ResourceStrings.GetString(82438990) + supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, description, notes, printerState, supplyType, supplyColor, supplyValue, readings, supplyModel, supplyPercent)
            Catch ex As Exception
                ' Each error entry is bracketed by the same delimiter line, with a time-stamped
                ' context message and then ex.Message between the brackets, and GravaLogError is
                ' called after every entry.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82326871))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Both alert lookups run even if the supply block failed; _deviceEvents also receives
            ' printerState, name, serial and readings gathered above.
            Alertas = GetDeviceAlerts(host, community, snmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, snmpVersion, printerState, _deviceName, _deviceSerial, readings)

            Try
                ' WriteXMLData runs first, and if it throws, SaveInventoryReport is skipped for this
                ' poll.
                WriteXMLData(host, community, snmpVersion, notes, description, printerState, timestamp)
                ' fixedValue1, fixedValue2, statusValue, alertValue and deviceType are used only
                ' in this call.
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, notes, description, printerState, deviceType, alertValue, stateText, location, details, host, statusValue, fixedValue1, fixedValue2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            ' Only SNMP failures land here, and unlike the inner handlers this entry also records
            ' host, so the failing device can be identified.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82326791))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + host)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub


End Class
