' Polls one printer over SNMP with a single Get request, then turns the reply into
' semicolon-separated report lines, a supply-level record, alerts and events, and XML and
' inventory output. _reportLines and _detailLines are cleared first, so after a call they hold
' only this device's lines. The toner, supply and output stages each have their own Try block, so
' a failure in one is written to _errorLog and flushed by GravaLogError while the later stages
' still run. Device name and serial come from the class fields _deviceName and _deviceSerial
' rather than from parameters.
Imports System.Data.SqlClient
Imports SnmpSharpNet
Imports System.Net.NetworkInformation
Imports System.Net
Imports System.Net.Sockets

Partial Public Class GetData

    Private Sub PollPrinter44(ByVal host As String, ByVal community As String, ByVal version As String, ByVal extended As Boolean)
        Try
            Dim communityName As New OctetString(community)
            Dim agentParams As New AgentParameters(communityName)
            Dim extra1 As String = ResourceStrings.GetString(82439336)
            Dim extra2 As String = ResourceStrings.GetString(82437233)
            ' readTime keeps minute precision for report lines, while readDate keeps only the day
            ' and is passed to SaveSupplyLevel.
            Dim readTime As String = Format(Date.Now, "yyyy-MM-dd HH:mm")
            Dim readDate As String = Format(Date.Now, "yyyy-MM-dd")
            _reportLines.Clear()
            _detailLines.Clear()
            Dim packet As Object
            ' The version text is matched after upper-casing and trimming, so " v2 " selects V2.
            ' Any other value leaves agentParams at its default version and packet at Nothing
            ' until Request assigns the reply.
            Select Case version.ToUpper.Trim
                Case "V1"
                    agentParams.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case "V2"
                    agentParams.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case "V3"
                    agentParams.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select
            Dim targetAddress As New SnmpSharpNet.IpAddress(host)
            ' The target uses port 161, a 2000 ms timeout and one retry.
            Dim target As New UdpTarget(CType(targetAddress, System.Net.IPAddress), 161, 2000, 1)
            Dim request As New Pdu(PduType.Get)
            ' The order of these bindings fixes the VbList indexes read below, from 0 for the
            ' first to 16 for the last. Inserting or removing a binding shifts every later index.
            request.VbList.Add("1.3.6.1.2.1.25.3.2.1.3.1")
            request.VbList.Add("1.3.6.1.2.1.1.1.0")
            request.VbList.Add("1.3.6.1.2.1.43.5.1.1.16.1")
            request.VbList.Add("1.3.6.1.2.1.43.5.1.1.17.1")
            request.VbList.Add("1.3.6.1.2.1.25.3.2.1.5.1")
            request.VbList.Add("1.3.6.1.2.1.25.3.5.1.2.1")
            request.VbList.Add("1.3.6.1.2.1.25.3.5.1.1.1")
            request.VbList.Add("1.3.6.1.2.1.25.3.5.1.1.2")
            request.VbList.Add("1.3.6.1.4.1.11.2.4.3.1.4.0")
            request.VbList.Add("1.3.6.1.2.1.25.3.2.1.2.1")
            request.VbList.Add("1.3.6.1.2.1.25.3.2.1.2.1")
            request.VbList.Add("1.3.6.1.2.1.25.3.2.1.4.1")
            request.VbList.Add("1.3.6.1.2.1.25.3.2.1.4.1")
            request.VbList.Add("1.3.6.1.2.1.25.3.2.1.6.1")
            request.VbList.Add("1.3.6.1.2.1.25.2.5.1.1.1")
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.2")
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.2")
            Try
                ' Finally closes the UDP target even when Request throws. Because packet is
                ' declared Object, every VbList access below is late-bound.
                packet = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try
            Dim deviceDescription As String = packet.VbList(0).Value.ToString
            Dim initialCount As String = "0"
            Dim systemDescription As String = packet.VbList(1).Value.ToString
            Dim printerName As String = packet.VbList(2).Value.ToString
            Dim statusText As String = String.Empty
            Dim statusCode As String = packet.VbList(3).Value.ToString
            ' The status code is compared with resource strings in order, and the first match
            ' picks the text. With no match, statusText stays empty.
            Select Case statusCode
                Case ResourceStrings.GetString(82437027) : statusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019) : statusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011) : statusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003) : statusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995) : statusText = ResourceStrings.GetString(82436943)
            End Select
            Dim deviceStatus As String = packet.VbList(4).Value.ToString
            Dim errorState As String = packet.VbList(5).Value.ToString
            ' A fixed run of fourteen zero bytes in the hex text is removed before HexToString
            ' converts the remainder.
            Dim decodedText1 As String = HexToString(packet.VbList(6).Value.ToString.Replace("00 00 00 00 00 00 00 00 00 00 00 00 00 00", String.Empty))
            Dim decodedText2 As String = HexToString(packet.VbList(7).Value.ToString.Replace("00 00 00 00 00 00 00 00 00 00 00 00 00 00", String.Empty))
            ' This conversion sits outside the inner Try blocks. A non-numeric value raises an
            ' exception that the outer handler, which catches only SnmpException, does not handle,
            ' so it reaches the caller.
            Dim alertCount As Integer = CInt(packet.VbList(8).Value.ToString)
            ' Each report line has the form name;serial;time;status;label;value. This alert line
            ' is added before the toner block, so it is kept even when toner parsing fails.
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readTime & ";" & deviceStatus & ";DeviceAlerts;" & alertCount)
            ' All five conversions run before any colour line is added, so one bad value drops all
            ' five lines, not just one.
            Try
                Dim cyan As Integer = CInt(packet.VbList(9).Value.ToString)
                Dim black As Integer = CInt(packet.VbList(10).Value.ToString)
                Dim yellow As Integer = CInt(packet.VbList(11).Value.ToString)
                ' others is the sum of two bindings, for example 20 and 35 give 55.
                Dim others As Integer = CInt(packet.VbList(12).Value.ToString) + CInt(packet.VbList(13).Value.ToString)
                Dim magenta As Integer = CInt(packet.VbList(14).Value.ToString)
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readTime & ";" & deviceStatus & ";black;" & CStr(black))
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readTime & ";" & deviceStatus & ";cyan;" & CStr(cyan))
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readTime & ";" & deviceStatus & ";yellow;" & CStr(yellow))
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readTime & ";" & deviceStatus & ";magenta;" & CStr(magenta))
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & readTime & ";" & deviceStatus & ";others;" & CStr(others))
            Catch ex As Exception
                _errorLog.Add(vbCrLf)
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm") & " : Toner")
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm") & ResourceStrings.GetString(82413964) & host)
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm") & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(vbCrLf)
                GravaLogError()
            End Try
            Try
                ' GetDeviceAlertsCode is called once for each comparison, which means two queries.
                ' Detail output is skipped when the code is 3 or 4.
                Dim shouldReport As Boolean = Not (GetDeviceAlertsCode(host, community, version) = 4) And Not (GetDeviceAlertsCode(host, community, version) = 3)
                If shouldReport Then
                    Dim supplyDescription As String = packet.VbList(15).Value.ToString
                    Dim detail1 As String = String.Empty
                    Dim detail2 As String = String.Empty
                    ' capacity and threshold are fixed strings written unchanged into the detail
                    ' line.
                    Dim capacity As String = "300"
                    Dim supplyLevel As Integer = CInt(packet.VbList(16).Value.ToString)
                    Dim threshold As String = "150"
                    _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & readTime & ";" & deviceStatus & ";" & alertCount & ";" & supplyDescription & ";" & detail1 & ";" & detail2 & ";" & capacity & ";" & supplyLevel & ";" & threshold)
                    ' SaveSupplyLevel gets the day-only readDate, the level parsed from binding 16
                    ' and colour and status values from _dh.
                    SaveSupplyLevel(_deviceName, _deviceSerial, readDate, deviceDescription, initialCount, deviceStatus, _dh.Toner, _dh.Color_Black, supplyDescription, alertCount, CStr(_dh.Spl_Serial_Status_Ok), supplyLevel)
                End If
            Catch ex As Exception
                _errorLog.Add(vbCrLf)
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm") & " : Alerts" & deviceDescription)
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm") & ResourceStrings.GetString(82413964) & host)
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm") & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(vbCrLf)
                GravaLogError()
            End Try
            ' These calls are outside the inner Try blocks, so only an SnmpException from them is
            ' logged here.
            Alertas = GetDeviceAlerts(host, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, version, deviceStatus, _deviceName, _deviceSerial, alertCount)
            Try
                ' If WriteXMLData throws, SaveInventoryReport is skipped and only the exception
                ' message is logged.
                WriteXMLData(host, community, version, initialCount, deviceDescription, deviceStatus, readTime)
                SaveInventoryReport(_deviceName, _deviceSerial, readTime, initialCount, deviceDescription, deviceStatus, errorState, printerName, statusText, decodedText1, decodedText2, host, systemDescription, extra1, extra2)
            Catch ex As Exception
                _errorLog.Add(vbCrLf)
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm") & ": Options")
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm") & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(vbCrLf)
                GravaLogError()
            End Try
        Catch ex As SnmpException
            _errorLog.Add(vbCrLf)
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm") & " : SNMP")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm") & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm") & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(vbCrLf)
            GravaLogError()
        End Try
    End Sub

End Class
