' Polls one printer over SNMP for six consumable readings and records each one both as a delimited
' text row in _detailLines and through SaveSupplyLevel. A single Get request carrying twelve OIDs
' is sent once over UDP. Six odd positions of the reply are then read, each in its own Try block,
' so one missing or unparsable value does not stop the others. Every row shares one timestamp, the
' class fields _deviceName and _deviceSerial, and the caller's short name and printer type. The
' first four readings carry the current page count, and the last two add lifeCount to it.
Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Imports System.Text
Imports System.Data.SqlClient
Imports System.Net.NetworkInformation
Imports System.Net

Partial Public Class GetData
    ''' <summary>
    ''' currentPageCount and lifeCount are only copied into the rows; no page count is read from the
    ''' device here. A null protocolVersion or an unparsable ipAddress raises an exception outside
    ''' the SnmpException handler, so it reaches the caller.
    ''' </summary>
    Private Sub QueryPrinterSupplies(ByVal ipAddress As String, ByVal communityString As String, ByVal protocolVersion As String, ByVal printerType As String, ByVal shortName As String, ByVal currentPageCount As Integer, ByVal lifeCount As Integer)
        Try
            ' The same community string is wrapped for whichever protocol version is chosen below.
            Dim community As New OctetString(communityString)
            Dim agentParams As New AgentParameters(community)
            ' Formatted once so that all six rows and saves from this poll carry an identical
            ' timestamp.
            Dim timeStamp As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim packet As Object
            ' Upper-casing and trimming make the match tolerant of case and surrounding spaces.
            ' The packet object created in each branch is replaced by the reply from
            ' target.Request, so what a branch really decides is agentParams.Version.
            Select Case protocolVersion.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select
            Dim target As UdpTarget
            ' The string is parsed by the SnmpSharpNet address type, then converted to
            ' System.Net.IPAddress for UdpTarget.
            Dim peer As New SnmpSharpNet.IpAddress(ipAddress)
            ' The arguments are agent port 161, a 2000 ms timeout and one retry. A silent device
            ' can therefore block this call for roughly two timeouts before an SnmpException is
            ' raised.
            target = New UdpTarget(CType(peer, System.Net.IPAddress), 161, 2000, 1)
            ' The reply is read by position, not by OID. The order of these twelve Add calls
            ' therefore fixes which value each supply block below picks up. Inserting or removing
            ' an OID shifts every reading after it.
            Dim requestPdu As Pdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82439468))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439906))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439879))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439805))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439774))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439700))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398913))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398855))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398882))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398808))
            requestPdu.VbList.Add(ResourceStrings.GetString(82403043))
            requestPdu.VbList.Add(ResourceStrings.GetString(82402969))
            Try
                ' Request blocks until a reply arrives or the retries run out. The Finally closes
                ' the UDP socket in both cases, before any failure reaches the outer SnmpException
                ' handler.
                packet = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try
            ' deviceLabel, model and source are the same for all six blocks. Only the supply code,
            ' name, colour, page count and level change per block.
            Dim deviceLabel As String = shortName
            Dim model As String = printerType
            Dim source As String = ResourceStrings.GetString(82364652)
            Try
                ' Each block uses its own supply-code resource string, and that string becomes the
                ' row's supply-code field and the value passed to SaveSupplyLevel.
                Dim supplyCode As String = ResourceStrings.GetString(82364556)
                Dim pageCount As Integer = currentPageCount
                Dim partNumber As String = System.String.Empty
                Dim remarks As String = System.String.Empty
                Dim supplyName As String = _dh.Solid_Ink
                Dim colorName As String = _dh.Color_Black
                ' A late-bound chain named by three resource strings: a property of the reply,
                ' then an indexed property at position 1, then a property whose ToString is
                ' converted with CInt. Position 1 is the second OID added to the request. A
                ' missing position or a non-numeric value throws here, so neither the row nor the
                ' save happens for this supply.
                Dim level As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                ' Eleven fields are joined with one separator string, in this order: device name,
                ' serial, timestamp, model, page count, supply code, part number, remarks, supply
                ' name, level, colour. Part number and remarks are empty, so they show up as
                ' separators with nothing between them. Any parser of these rows depends on this
                ' order.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & CStr(pageCount) & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & remarks & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & CStr(level) & ResourceStrings.GetString(82438990) & colorName)
                ' The line is added before the save. If SaveSupplyLevel throws, the line stays
                ' in _detailLines even though the reading was not stored.
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, deviceLabel, source, model, supplyName, colorName, supplyCode, pageCount, partNumber, level)
            Catch se As Exception
                ' This can happen while reading this information
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                ' Failures of this one supply are logged as a group. The same resource string
                ' opens and closes the group, and between those lines come the short name, IP,
                ' model and exception message. Execution then moves on to the next supply block
                ' instead of leaving the method.
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82364619) & deviceLabel)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & ipAddress)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & model)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & se.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            End Try
            ' Same pattern as the first block, with a different supply code and colour. It reads
            ' position 3 of the reply, which is the fourth OID added.
            Try
                Dim supplyCode As String = ResourceStrings.GetString(82364632)
                Dim pageCount As Integer = currentPageCount
                Dim partNumber As String = System.String.Empty
                Dim remarks As String = System.String.Empty
                Dim supplyName As String = _dh.Solid_Ink
                Dim colorName As String = _dh.Color_Cyan
                Dim level As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & CStr(pageCount) & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & remarks & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & CStr(level) & ResourceStrings.GetString(82438990) & colorName)
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, deviceLabel, source, model, supplyName, colorName, supplyCode, pageCount, partNumber, level)
            Catch se As Exception
                ' This can happen while reading this information
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                ' The logging matches the first block, so a failure here does not affect the
                ' magenta, yellow or later readings.
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82364619) & deviceLabel)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & ipAddress)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & model)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & se.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            End Try
            ' Reads position 5 of the reply, which is the sixth OID added. Everything else follows
            ' the earlier blocks, apart from the supply code and colour.
            Try
                Dim supplyCode As String = ResourceStrings.GetString(82364598)
                Dim pageCount As Integer = currentPageCount
                Dim partNumber As String = System.String.Empty
                Dim remarks As String = System.String.Empty
                Dim supplyName As String = _dh.Solid_Ink
                Dim colorName As String = _dh.Color_Magenta
                Dim level As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & CStr(pageCount) & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & remarks & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & CStr(level) & ResourceStrings.GetString(82438990) & colorName)
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, deviceLabel, source, model, supplyName, colorName, supplyCode, pageCount, partNumber, level)
            Catch se As Exception
                ' This can happen while reading this information
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                ' The failure group names the device and model but not the colour, so the
                ' exception message is the only thing that tells one failing block from another.
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82364619) & deviceLabel)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & ipAddress)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & model)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & se.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            End Try
            ' Reads position 7 of the reply, which is the eighth OID added, and is the last of the
            ' four blocks stamped with currentPageCount alone.
            Try
                Dim supplyCode As String = ResourceStrings.GetString(82364927)
                Dim pageCount As Integer = currentPageCount
                Dim partNumber As String = System.String.Empty
                Dim remarks As String = System.String.Empty
                Dim supplyName As String = _dh.Solid_Ink
                Dim colorName As String = _dh.Color_Yellow
                Dim level As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & CStr(pageCount) & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & remarks & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & CStr(level) & ResourceStrings.GetString(82438990) & colorName)
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, deviceLabel, source, model, supplyName, colorName, supplyCode, pageCount, partNumber, level)
            Catch se As Exception
                ' This can happen while reading this information
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                ' As in the blocks above, a failure here is logged and skipped, and the two
                ' remaining readings are still attempted.
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82364619) & deviceLabel)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & ipAddress)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & model)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & se.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            End Try
            ' From this block on, the colour field carries _dh.Color_Na and the page count
            ' includes lifeCount. This block reads position 9 of the reply, which is the tenth OID
            ' added.
            Try
                Dim supplyCode As String = ResourceStrings.GetString(82364896)
                ' For example, currentPageCount 12000 and lifeCount 3000 give 15000 in both the
                ' row and the save. If the sum exceeds Integer.MaxValue, default overflow checking
                ' throws here, and the handler below logs it and skips this supply.
                Dim pageCount As Integer = currentPageCount + lifeCount
                Dim partNumber As String = System.String.Empty
                Dim remarks As String = System.String.Empty
                ' CStr turns this member into a String before it is used as both the row's
                ' supply-name field and the SaveSupplyLevel argument.
                Dim supplyName As String = CStr(_dh.Xerox_Waste_Tray)
                Dim colorName As String = _dh.Color_Na
                Dim level As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & CStr(pageCount) & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & remarks & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & CStr(level) & ResourceStrings.GetString(82438990) & colorName)
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, deviceLabel, source, model, supplyName, colorName, supplyCode, pageCount, partNumber, level)
            Catch se As Exception
                ' This can happen while reading this information
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                ' Logged the same way as the other blocks. A failed waste reading leaves the
                ' cleaner-unit block below free to run.
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82364619) & deviceLabel)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & ipAddress)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & model)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & se.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            End Try
            ' The last block reads position 11, which is the twelfth and final OID added. Its page
            ' count is the same currentPageCount + lifeCount sum as the block above.
            Try
                Dim supplyCode As String = ResourceStrings.GetString(82364883)
                Dim pageCount As Integer = currentPageCount + lifeCount
                Dim partNumber As String = System.String.Empty
                Dim remarks As String = System.String.Empty
                Dim supplyName As String = _dh.Cleaner_Unit
                Dim colorName As String = _dh.Color_Na
                ' Like the other blocks, any shortfall in the reply's list, such as fewer than
                ' twelve bindings, surfaces here as an exception and is caught below.
                Dim level As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & CStr(pageCount) & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & remarks & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & CStr(level) & ResourceStrings.GetString(82438990) & colorName)
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, deviceLabel, source, model, supplyName, colorName, supplyCode, pageCount, partNumber, level)
            Catch se As Exception
                ' This can happen while reading this information
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                ' This is the last per-supply handler. After it, the method ends normally even if
                ' every one of the six readings failed.
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82364619) & deviceLabel)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & ipAddress)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & model)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & se.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            End Try
        Catch ex As SnmpException
            ' Only SnmpException is handled here. In practice it comes from building the target or
            ' sending the request, since every exception inside the six supply blocks is caught
            ' locally. Other exception types from the setup steps propagate to the caller. This
            ' group logs the IP and message but not the model.
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82364492))
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & ipAddress)
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
        End Try
    End Sub

End Class
